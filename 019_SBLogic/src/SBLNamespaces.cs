// Namespaces the logic files import with using (the engine's and the report tool's) although they use no type of
// them; declared empty so the imports resolve.
namespace SBLCode { }
namespace SBLibrary { }
namespace SBLogicdefined { }
namespace SBLMessage { }
namespace SBLHH { }
namespace SBLData { }
namespace SBLDRS { }
namespace SBLCom { }
namespace SBCommon { }
namespace SBCls { }
namespace SAILDLL { }
namespace iAR2 { }
namespace SBLogic.newHP { }
namespace SBLogic.SBLizBase { }
