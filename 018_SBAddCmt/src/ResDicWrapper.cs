/*
 * Binds a ResDicCS to one id3/ncode/kid key and forwards reads and writes to it. WriteResDic turns
 * the selected option positions of a CSBCMC into ResDicElem entries, then saves them along with a
 * display value.
 */
using System;

namespace SBAddCmt
{
	public class ResDicWrapper
	{
		private ResDicCS rdCS;


		public int Disp {
			get {
				return rdCS.Disp;
			}
		}

		public ResDicWrapper(ResDicCS rdCS, int oId3, int oNcode, CSBCMC cmc) {
			// A null cmc gives kid 0.
			this.Init(rdCS, oId3, oNcode, cmc != null ? cmc.KID : 0);
		}
		public ResDicWrapper(ResDicCS rdCS, int oId3, int oNcode, int kid)
		{
			this.Init(rdCS, oId3, oNcode, kid);
		}

		public void Init(ResDicCS rdCS, int oId3, int oNcode, int kid)
		{
			this.rdCS = rdCS;
			this.rdCS.SetId3NcKid(oId3, oNcode, kid);
		}

		public bool ReadResDic()
		{
			return this.rdCS.ReadResDic();
		}

		public void WriteResDic(CSBCMC cmc,int[] SelLoc, int disp) {

			ResDicElem[]  rdl = MakeResDicEleArray(cmc, SelLoc);

			this.rdCS.rgRdElem = rdl;
			this.rdCS.Disp = disp;
			this.rdCS.WriteResDic();

		}
		public static ResDicElem[] MakeResDicEleArray(CSBCMC cmc, int[] SelLoc) {

			ResDicElem[]  rdl;
			if (SelLoc != null) {
				rdl = new ResDicElem[SelLoc.Length];
				for (int i=0; i<SelLoc.Length; i++) {
					int id3   = cmc.Opt[SelLoc[i]].m_sID3;
					int ncode = cmc.Opt[SelLoc[i]].m_sNCODE;
					String[] Comment=new String[0];
					Boolean readChokkin = false;
					// An element with a comment keeps it, and it is flagged only when the format
					// is Chokkin. An element without a comment saves an empty comment array and is
					// never flagged.
					if (cmc.Exp.Elements[SelLoc[i]].valComment!=null) {
						Comment = cmc.Exp.Elements[SelLoc[i]].valComment;
						if (cmc.resDicYoushiki == ResDicYoushiki.Chokkin)  {
							readChokkin = true;
						}
					}
					ResDicElem elem = new ResDicElem(id3, ncode, Comment);
					elem.ReadChokkin = readChokkin;
					rdl[i] = elem;
				}
			}
			else {
				// A null selection saves an empty element list, which replaces anything stored
				// earlier.
				rdl = new ResDicElem[0];
			}

			return rdl;
		}

		public bool ReadNoShowRec( ) {
			return this.rdCS.ReadNoShowRec();
		}

		public void WriteNoShowRec( ) {
			this.rdCS.WriteNoShowRec();
		}

		public void DeleteNoShowRec( ) {
			this.rdCS.DeleteNoShowRec();
		}

		public ResDicElem[] RetElem {
			get {
				// Copies the untyped array from ResDicCS into a typed one. It relies on Rdm having
				// been set by a read or a write.
				object[] obj=this.rdCS.rgRdElem;
				ResDicElem[] arr=new ResDicElem[obj.Length];
				for (int i=0; i<obj.Length; i++) {
					arr[i] = (ResDicElem)obj[i];
				}
				return arr;
			}
		}
	}
}
