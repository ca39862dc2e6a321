using System;
using System.IO;
using System.Threading;
using OnLineSK;

namespace OnLineSK.Tests
{
    /// <summary>
    /// One host of the library in a temporary folder: the request, result and storage folders, the
    /// terminal stand-in answering from a copy of its sample register (or a register of the test's),
    /// and an OnLineSKBase set up on those folders.
    /// </summary>
    public sealed class Exchange : IDisposable
    {
        public const string Pe1 = "TG_P_PNAME=\"山田太郎\",TG_P_PBIRTH=1980 3 7,TG_P_PSEX=1,TG_P_PIDNUM=101";
        public const string Ho1 = "TG_H_HO_SHURUI=2,TG_H_HO_NO=\"06139999\",TG_H_HO_HIHONO=\"1234 5678\",TG_H_HO_KAISHI=2020 4 1,TG_H_HO_SHUURYOU=2155 255 255,TG_H_HO_JIKORITU=30,TG_H_HO_LOGIC=0";
        public const string Pe2 = "TG_P_PNAME=\"佐藤花子\",TG_P_PBIRTH=1943 6 15,TG_P_PSEX=2,TG_P_PIDNUM=102";
        public const string Ho2 = "TG_H_HO_SHURUI=78,TG_H_HO_NO=\"39131234\",TG_H_HO_HIHONO=\" 00012345\",TG_H_HO_KAISHI=2023 8 1,TG_H_HO_SHUURYOU=2024 7 31,TG_H_HO_JIKORITU=10,TG_H_HO_LOGIC=0";
        public const string Pe3 = "TG_P_PNAME=\"鈴木一郎\",TG_P_PBIRTH=1970 1 1,TG_P_PIDNUM=103";
        public const string Ho3 = "TG_H_HO_SHURUI=24,TG_H_HO_NO=\"12131015\",TG_H_HO_HIHONO=\" 7654321\",TG_H_HO_KAISHI=2024 4 1,TG_H_HO_SHUURYOU=2155 255 255,TG_H_HO_JIKORITU=0,TG_H_HO_LOGIC=0";

        public readonly string Root;
        public readonly OnLineSKBase Sk;
        public readonly OnLineSKTerminal.Terminal Terminal;
        private readonly string oldDirectory;

        public Exchange(bool answer = true, string register = null)
        {
            Root = Path.Combine(Path.GetTempPath(), "OnLineSK.Tests", Guid.NewGuid().ToString("N"));
            foreach (string f in new[] { "req", "res", "face", "ocr", "multi", "yakuzai", "yakuzaipdf", "kenshin", "kenshinpdf" })
            {
                Directory.CreateDirectory(Folder(f));
            }
            File.WriteAllText(Folder("register.xml"), register ?? File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "register.xml")));
            oldDirectory = Directory.GetCurrentDirectory();
            // The library writes its logs and unpacks ZIPs in the current folder.
            Directory.SetCurrentDirectory(Root);
            Logger.ResetError();

            Terminal = new OnLineSKTerminal.Terminal(Folder("req"), Folder("res"), Folder("register.xml"));
            if (answer)
            {
                Terminal.Start();
            }
            Sk = new OnLineSKBase();
            Sk.SetXmlFolder(Folder("req"), Folder("res"));
            Sk.SetFaceXmlFolder(Folder("face"));
            Sk.SetOCRXmlFolder(Folder("ocr"));
            Sk.SetMultiXmlHozonFolder(Folder("multi"));
            Sk.SetYakuzaiXmlHozonFolder(Folder("yakuzai"));
            Sk.SetYakuzaiPdfHozonFolder(Folder("yakuzaipdf"));
            Sk.SetTokuteikenshinXmlHozonFolder(Folder("kenshin"));
            Sk.SetTokuteikenshinPdfHozonFolder(Folder("kenshinpdf"));
            Sk.SetIryoukikanBango("1312345678");
            Sk.SetShikakuKakuninbi(2024, 6, 10);
            Sk.SetIkkatsuRetryTime(1);
        }

        public string Folder(string name)
        {
            return Path.Combine(Root, name);
        }

        /// <summary>Starts an import with a handler and gives its final notice (lparam), -1 if none came.</summary>
        public int Wait(Action<OnLineSKEventHandler> import, int timeout = 20000)
        {
            int result = -1;
            ManualResetEvent done = new ManualResetEvent(false);
            import((w, l, m) =>
            {
                if (l != XmlManager.XML_PROSESSING)
                {
                    result = l;
                    done.Set();
                }
            });
            done.WaitOne(timeout);
            return result;
        }

        /// <summary>The inquiry of patient index (001) and its result notice.</summary>
        public int Inquire(int index)
        {
            Sk.ExportShikakuRequestXml(index);
            return Wait(h => Sk.ImportShikakuResultXmlCS(15000, 1, h));
        }

        public string Hoken(int i)
        {
            string pe = "", ho = "";
            Sk.GetHokenStr(i, ref pe, ref ho);
            return ho;
        }

        public string Perb(int i)
        {
            string pe = "", ho = "";
            Sk.GetHokenStr(i, ref pe, ref ho);
            return pe;
        }

        public void Dispose()
        {
            Sk.StopWaitResultXml();
            Terminal.Stop();
            Directory.SetCurrentDirectory(oldDirectory);
            try
            {
                Directory.Delete(Root, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
