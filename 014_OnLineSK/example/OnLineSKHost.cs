// The host's part for 014_OnLineSK: what the receipt program does with the library, run against the
// eligibility terminal stand-in (stubs/OnLineSKTerminal) in a temporary folder of its own. Each
// exchange prints a line or a few. Run from the root of the checkout (see README):
//   MONO_IOMAP=all xvfb-run -a mono 014_OnLineSK/example/bin/Debug/net48/OnLineSKHost.exe
using System;
using System.IO;
using System.Threading;
using OnLineSK;

static class Host
{
    /// <summary>
    /// This is the single library instance that every step works on, and the Hoken helper reads
    /// from it. Rows persist from one step to the next, which is why several steps clear the list
    /// and fill it again.
    /// </summary>
    static OnLineSKBase sk;

    /// <summary>Starts an import with a handler and waits for its final notice (lparam).</summary>
    static int Wait(Action<OnLineSKEventHandler> import)
    {
        // Stays -1 when no final notice arrives within the wait, because the timed-out wait leaves
        // it untouched.
        int result = -1;
        // The handler may run on the library's notifying thread, and the event carries its final
        // lparam back to this thread. Progress notices (XML_PROSESSING) are skipped, so only the
        // last notice ends the wait.
        ManualResetEvent done = new ManualResetEvent(false);
        import((w, l, m) => { if (l != XmlManager.XML_PROSESSING) { result = l; done.Set(); } });
        // The wait is at most 20 seconds, which is not shorter than any timeout the host passes
        // (10000 or 20000 ms). The return value of WaitOne is ignored, and result alone tells the
        // outcome.
        done.WaitOne(20000);
        return result;
    }

    static string Hoken(int i)
    {
        string pe = "", ho = "";
        // GetHokenStr fills both strings by ref, so both must be initialized first; only the
        // insurance part is returned.
        sk.GetHokenStr(i, ref pe, ref ho);
        return ho;
    }

    /// <summary>The named tags of a tag string, in its order.</summary>
    static string Tags(string tags, params string[] names)
    {
        // Keeps each comma-separated entry that begins with one of the names followed by "=", in
        // the order of the tag string. For example, "A=1,B=2,C=3" with names C and A gives
        // "A=1,C=3".
        return string.Join(",", Array.FindAll(tags.Split(','), t => Array.Exists(names, n => t.StartsWith(n + "="))));
    }

    static void Show(string title, object value)
    {
        Console.WriteLine(title + ": " + value);
    }

    static void Main()
    {
        // Each run starts from an empty folder under the system temp path: the old folder is
        // deleted with all its contents, then the nine subfolders are created again.
        string root = Path.Combine(Path.GetTempPath(), "OnLineSKHost");
        if (Directory.Exists(root)) Directory.Delete(root, true);
        foreach (string f in new[] { "req", "res", "face", "ocr", "multi", "yakuzai", "yakuzaipdf", "kenshin", "kenshinpdf" }) Directory.CreateDirectory(Path.Combine(root, f));
        // register.xml is taken from the executable's folder and copied into the run folder, where
        // the terminal below reads it.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "register.xml"), Path.Combine(root, "register.xml"));
        // Relative paths now resolve inside the run folder.
        Directory.SetCurrentDirectory(root);
        // The terminal gets the same req and res folders that SetXmlFolder gives the library,
        // which is how requests reach it and replies come back. It is started before any request
        // is written.
        var terminal = new OnLineSKTerminal.Terminal(root + "/req", root + "/res", root + "/register.xml");
        terminal.Start();

        // settings
        sk = new OnLineSKBase();
        // Init comes before every Set call, and all settings are in place before the first export.
        sk.Init();
        // These must be the same two folders that were handed to the terminal.
        sk.SetXmlFolder(root + "/req", root + "/res");
        sk.SetFaceXmlFolder(root + "/face");
        sk.SetOCRXmlFolder(root + "/ocr");
        sk.SetMultiXmlHozonFolder(root + "/multi");
        sk.SetYakuzaiXmlHozonFolder(root + "/yakuzai");
        sk.SetYakuzaiPdfHozonFolder(root + "/yakuzaipdf");
        sk.SetTokuteikenshinXmlHozonFolder(root + "/kenshin");
        sk.SetTokuteikenshinPdfHozonFolder(root + "/kenshinpdf");
        sk.SetNetID(1);
        sk.SetIryoukikanBango("1312345678");
        // The confirmation date is fixed rather than taken from the clock, so results do not
        // depend on the day of the run.
        sk.SetShikakuKakuninbi(2024, 6, 10);
        sk.SetIkkatsuRetryTime(1);
        sk.ShowErrMsg(0);
        sk.SetSortOrder(1);
        sk.SetDifferenceMode(1);
        sk.SetCompareMode(0);

        // the patient list: two patients of the receipt program
        string pe1 = "TG_P_PNAME=\"山田太郎\",TG_P_PBIRTH=1980 3 7,TG_P_PSEX=1,TG_P_PIDNUM=101";
        string ho1 = "TG_H_HO_SHURUI=2,TG_H_HO_NO=\"06139999\",TG_H_HO_HIHONO=\"1234 5678\",TG_H_HO_KAISHI=2020 4 1,TG_H_HO_SHUURYOU=2155 255 255,TG_H_HO_JIKORITU=30,TG_H_HO_LOGIC=0";
        string pe2 = "TG_P_PNAME=\"佐藤花子\",TG_P_PBIRTH=1943 6 15,TG_P_PSEX=2,TG_P_PIDNUM=102";
        string ho2 = "TG_H_HO_SHURUI=78,TG_H_HO_NO=\"39131234\",TG_H_HO_HIHONO=\" 00012345\",TG_H_HO_KAISHI=2023 8 1,TG_H_HO_SHUURYOU=2024 7 31,TG_H_HO_JIKORITU=10,TG_H_HO_LOGIC=0";
        // Rows are addressed by their order of addition: pe1/ho1 is row 0 and pe2/ho2 is row 1.
        sk.AddHokenStr(pe1, ho1);
        sk.AddHokenStr(pe2, ho2);
        // Rewrites row 1 with the same strings it was added with.
        sk.SetHokenStr(1, pe2, ho2);
        Show("patients", sk.GetHokenCount());

        // eligibility inquiry, one patient (001) and the reading of its result
        sk.SetGendogakutekiyoNinteishoTeikyo(0, 1);
        // Index 0 puts only the first row into the request, and the CS import on the next line
        // reads its reply.
        sk.ExportShikakuRequestXml(0);
        Show("inquiry 001", Wait(h => sk.ImportShikakuResultXmlCS(10000, 1, h)));
        int result = 0, change = 0; string reason = "";
        // result, reason and change are reused by later steps, and each call overwrites them by
        // ref.
        sk.GetShikakuResult(0, ref result, ref reason, ref change);
        Show("result", "validity " + result + ", changed " + change + ", rows " + sk.GetHokenCount() + ", classification " + sk.GetReferenceClassification(0) + ", card " + sk.GetInsuredCardClassification(0) + ", limit consent " + sk.GetGendogakutekiyoNinteishoTeikyo(0) + ", executed " + sk.GetProcessExecutionTime(0));
        Show("HOBUF", Hoken(0));
        Show("changes", "\n" + sk.GetKakuninResultText(0, -1));
        Show("subsidy row", "\n" + sk.GetKakuninResultText(2, 2));
        // Room for ten row indexes, but only the first two are printed.
        int[] same = new int[10];
        Show("same patient", sk.GetSamePatientList(0, ref same) + " rows: " + same[0] + "," + same[1]);
        // C# evaluates the concatenation left to right, so the file name is read before
        // DeleteShikakuResultXmlFile runs.
        Show("result file", Path.GetFileName(sk.GetShikakuResultXmlFileName(0)) + " deleted " + sk.DeleteShikakuResultXmlFile(0));

        // bulk inquiry (005, 007) of the list
        sk.ClearAllHoken();
        // The list is cleared and rebuilt from the original strings, so the bulk request starts
        // from the same two rows.
        sk.AddHokenStr(pe1, ho1);
        sk.AddHokenStr(pe2, ho2);
        // -1 puts every row into one request; its import waits 20000 ms, the same as Wait's own
        // limit.
        sk.ExportShikakuRequestXml(-1);
        Show("bulk inquiry 005/007", Wait(h => sk.ImportShikakuResultXmlCS(20000, 1, h)));
        // Row 1, the second patient, is read from the bulk reply.
        sk.GetShikakuResult(1, ref result, ref reason, ref change);
        Show("second patient", "validity " + result + ", specific disease " + sk.GetTokuteishippeiRyoyoJuryoshoTeikyo(1) + ", HOBUF " + Hoken(1));

        // reference numbers: one patient (003), then the list (009, 011)
        sk.SetReference(0, "REF101");
        // Wait runs first in the chain, so GetReference reads row 0 only after the registration
        // has ended.
        Show("register 003", Wait(h => sk.RegisterHokenReferenceCS(0, 10000, 1, h)) + " reference " + sk.GetReference(0));
        // Both rows get new references, and -1 then registers the whole list in one request.
        sk.SetReference(0, "REF101B");
        sk.SetReference(1, "REF102");
        Show("register 009/011", Wait(h => sk.RegisterHokenReferenceCS(-1, 20000, 1, h)) + " references " + sk.GetReference(0) + ", " + sk.GetReference(1));

        // home-visit (025) and online (027) eligibility
        sk.ExportShikakuHomonRequestXml(1);
        // Row 1 is sent. Newlines in the mode-2 text become " / " so the output stays on one
        // printed line.
        Show("home visit 025", Wait(h => sk.ImportShikakuHomonResultXmlCS(10000, 1, h)) + " " + sk.GetKakuninResultText(1, 2).Replace("\n", " / "));
        sk.ExportShikakuOnlineRequestXml(0);
        Show("online 027", Wait(h => sk.ImportShikakuOnlineResultXmlCS(10000, 1, h)) + " " + sk.GetKakuninResultText(0, 4).Replace("\n", " / "));

        // viewing cancel (037)
        sk.ExportEtsuranTorikeshiRequestXml(0);
        Show("viewing cancel 037", Wait(h => sk.ImportEtsuranTorikeshiRequestXmlCS(10000, 1, h)));

        // drug information (YZK) with its PDF, the checkups (TKK), treatment information
        sk.SetYakuzaiKikan(0, 2024, 1, 1, 2024, 5, 31, 0, 0, 0);
        // The drug and checkup imports are the non-CS forms with no handler, so no Wait is used.
        // Results are then read by patient number 101 and by row 0.
        sk.ExportYakuzaiRequestXml(0, 3);
        sk.ImportYakuzaiResultXml(10000, 1);
        string start = "", end = "", pdf = ""; int flag = 0;
        // start and end are overwritten by GetYakuzaiEtsuran two lines below, so the printout
        // shows the consent period, not these values.
        sk.GetLastYakuzaiXmlInfo(101, ref start, ref end);
        sk.GetYakuzaiPdfInfo(101, ref pdf);
        sk.GetYakuzaiEtsuran(0, ref flag, ref start, ref end);
        Show("drug information", "xml " + Path.GetFileName(sk.GetYakuzaiResultXmlFileName(0)) + ", pdf " + pdf + ", consent " + flag + " " + start + "-" + end + ", open " + sk.OpenYakuzaiPdf(101));
        // Kind 2 is exported and imported before kind 1, and the PDF information is read only
        // after both.
        sk.ExportTokuteikenshinRequestXml(0, 2);
        sk.ImportTokuteikenshinResultXml(10000, 1);
        sk.ExportTokuteikenshinRequestXml(0, 1);
        sk.ImportTokuteikenshinResultXml(10000, 1);
        sk.GetTokuteikenshinPdfInfo(101, ref pdf);
        sk.GetTokuteikenshinEtsuran(0, ref flag, ref start, ref end);
        Show("checkups", "xml " + Path.GetFileName(sk.GetTokuteikenshinResultXmlFileName(0)) + ", pdf " + pdf + ", consent " + flag + ", open " + sk.OpenTokuteikenshinPdf(101));
        // The flag stays at 1 only for this export and import, and is reset to 0 before the
        // treatment results are read.
        sk.SetReqMedicalTreatment(1);
        sk.ExportYakuzaiRequestXml(0, 3);
        sk.ImportYakuzaiResultXml(10000, 1);
        sk.SetReqMedicalTreatment(0);
        sk.GetShinryoPdfInfo(101, ref pdf);
        // These values are overwritten at once by GetShinryoEtsuran and are never printed.
        sk.GetLastShinryoXmlInfo(101, ref start, ref end);
        sk.GetShinryoEtsuran(0, ref flag, ref start, ref end);
        // os and oe receive the operation period, but only the flag is printed.
        int operation = 0; string os = "", oe = "";
        sk.GetShujutsuEtsuran(0, ref operation, ref os, ref oe);
        Show("treatment information", "pdf " + pdf + ", diagnosis consent " + flag + ", operation consent " + operation + ", open " + sk.OpenShinryoPdf(101));

        // bulk acquisition: the uploads (013, 017, 021) and their downloads (015, 019, 023)
        sk.ExportItakusakiRequestXml(2024, 6);
        Show("upload 013", Wait(h => sk.ImportItakusakiResultXmlCS(10000, 1, h)));
        sk.ExportHomonShinryoRequestXml(2024, 4, 1, 2024, 6, 30);
        Show("upload 017", Wait(h => sk.ImportHomonShinryoResultXmlCS(10000, 1, h)));
        sk.ExportOnlineShinryoRequestXml(2024, 4, 1, 2024, 6, 30, 2024, 5, 1, 2024, 6, 30);
        Show("upload 021", Wait(h => sk.ImportOnlineShinryoResultXmlCS(10000, 1, h)));
        // 1|4|8 = 13 selects the Itaku, Houmon and Online kinds of IkkatsuType. The count returned
        // sizes the array and bounds the loop.
        int uploads = sk.ReadMultiUploadResult(1 | 4 | 8);
        string[] uploaded = new string[uploads];
        for (int i = 0; i < uploads; i++)
        {
            string number = "", reception = "";
            sk.GetMultiUploadResultInfo(i, ref number, ref reception);
            uploaded[i] = sk.GetMultiUploadResultFile(i);
            Show("  uploaded", uploaded[i] + " kind " + sk.GetMultiUploadResultKind(i) + " reception " + number + " " + reception);
        }
        // Each uploaded file gets its own download request, exported and imported one at a time.
        foreach (string file in uploaded)
        {
            sk.ExportMultiDownloadRequestXml(file);
            // Substring(0, 8) requires every uploaded file name to have at least eight characters.
            Show("download " + file.Substring(0, 8), Wait(h => sk.ImportMultiDownloadResultXmlCS(10000, 1, h)));
        }
        int ok = 0, ng = 0;
        // ok and ng come back by ref, and the return value is printed as the number of zip files.
        Show("unzip", sk.UnzipMultiDownload(ref ok, ref ng) + " zip, " + ok + " ok, " + ng + " failed");
        // Empty start and end are passed before the download results are read.
        sk.SetMultiStartKikan("", "");
        int downloads = sk.ReadMultiDownloadResult(1 | 4 | 8);
        for (int i = 0; i < downloads; i++)
        {
            string number = "", executed = "", month = "", cf = "", ct = "", ef = "", et = "";
            sk.GetMultiDownloadResultInfo(i, ref number, ref executed, ref month);
            // number and executed are filled twice, the second time by
            // GetMultiDownloadResultInfo2, which also gives the two date ranges.
            sk.GetMultiDownloadResultInfo2(i, ref number, ref executed, ref cf, ref ct, ref ef, ref et);
            Show("  downloaded", sk.GetMultiDownloadResultFile(i) + " kind " + sk.GetMultiDownloadResultKind(i) + " month " + month + " consent " + cf + "-" + ct + " seen " + ef + "-" + et);
        }
        // Only the first download result is imported into the patient list.
        string itaku = sk.GetMultiDownloadResultFile(0);
        Show("import " + itaku, sk.ImportMultiResultXml(itaku) + ": " + sk.GetHokenCount() + " patients, errors " + sk.GetErrorMsgCount());
        // GetHokenCount is called on every pass, so the loop follows the list as it stands.
        for (int i = 0; i < sk.GetHokenCount(); i++)
        {
            string pe = "", ho = "";
            sk.GetHokenStr(i, ref pe, ref ho);
            Show("  row " + i, Tags(pe, "TG_P_PNAME", "TG_P_PIDNUM") + "," + Tags(ho, "TG_H_HO_SHURUI", "TG_H_HO_NO", "TG_H_HO_HIHONO", "TG_H_HO_JIKORITU", "TG_H_HO_HONAME"));
        }
        // An empty name shows what ExportMultiDownloadRequestXml returns when it is given no file.
        Show("download of no file", sk.ExportMultiDownloadRequestXml(""));

        // an NG reply and the exchanges after it: the registration of a number the register does not
        // know (003); the number mended, the inquiry (001), told through the handler; then the registration
        sk.ClearAllHoken();
        // Only the second block of the insured number is changed; SetHokenStr below puts the
        // original ho1 back into row 0.
        sk.AddHokenStr(pe1, ho1.Replace("1234 5678", "1234 9999"));
        sk.SetReference(0, "REF109");
        // The NG reply still ends the wait, so its final notice is what gets printed.
        Show("register 003, unknown number", Wait(h => sk.RegisterHokenReferenceCS(0, 10000, 1, h)));
        sk.SetHokenStr(0, pe1, ho1);
        sk.ExportShikakuRequestXml(0);
        Show("inquiry 001, number mended", Wait(h => sk.ImportShikakuResultXmlCS(10000, 1, h)));
        sk.GetShikakuResult(0, ref result, ref reason, ref change);
        Show("  result", "validity " + result + ", HOBUF " + Tags(Hoken(0), "TG_H_HO_NO", "TG_H_HO_HIHONO"));
        sk.SetReference(0, "REF109");
        Show("register 003 again", Wait(h => sk.RegisterHokenReferenceCS(0, 10000, 1, h)) + " reference " + sk.GetReference(0));

        // welfare tickets: the inquiry of a welfare recipient
        sk.ClearAllHoken();
        sk.AddHokenStr("TG_P_PNAME=\"鈴木一郎\",TG_P_PBIRTH=1970 1 1,TG_P_PIDNUM=103", "TG_H_HO_SHURUI=24,TG_H_HO_NO=\"12131015\",TG_H_HO_HIHONO=\" 7654321\",TG_H_HO_KAISHI=2024 4 1,TG_H_HO_SHUURYOU=2155 255 255,TG_H_HO_JIKORITU=0,TG_H_HO_LOGIC=0");
        sk.ExportShikakuRequestXml(0);
        Show("welfare inquiry", Wait(h => sk.ImportShikakuResultXmlCS(10000, 1, h)));
        // SetCurrentIryokenPos runs before GetCurrentIryokenPos in the chain, so the current
        // position printed reflects that selection.
        Show("tickets", sk.GetIryokenCount(0) + ", select 1: " + sk.SetCurrentIryokenPos(0, 1) + ", current " + sk.GetCurrentIryokenPos(0));
        Show("ticket 1", "\n" + sk.GetIryokenText(0, 1));

        // My Number card readings in the face folder, and OCR results
        sk.ClearAllHoken();
        // ReadCard is a call on the terminal object, not on the library; it writes into the same
        // face folder that SetFaceXmlFolder named.
        Show("card read", terminal.ReadCard(root + "/face", "5678"));
        Show("card read", terminal.ReadCard(root + "/face", "00012345"));
        // The period starts five minutes back in yyyyMMddHHmmss form with an empty end, so the
        // readings just written fall inside it.
        sk.SetFaceTaishoKikan(DateTime.Now.AddMinutes(-5).ToString("yyyyMMddHHmmss"), "");
        // Split('\n')[1] requires the mode-1 text to have at least two lines.
        Show("cards", Wait(h => sk.ImportShikakuResultXmlCS(10000, 0, h)) + ": " + sk.GetHokenCount() + " patients, first " + sk.GetKakuninResultText(0, 1).Split('\n')[1]);
        sk.ClearAllHoken();
        terminal.ReadCard(root + "/ocr", "7654321");
        sk.SetOCRTaishoKikan(DateTime.Now.AddMinutes(-5).ToString("yyyyMMddHHmmss"), "");
        Show("OCR", Wait(h => sk.ImportOCRShikakuResultXmlCS(10000, 0, h)) + ": " + sk.GetHokenCount() + " patients, tickets " + sk.GetIryokenCount(0));
        // Row 0's result XML is kept, the list is cleared, and the XML is set back into row 0; the
        // printed count shows the rows it rebuilt.
        string xml = sk.GetShikakuResultXml(0);
        sk.ClearAllHoken();
        Show("result XML back in", sk.SetShikakuResultXml(0, xml) + ": " + sk.GetHokenCount() + " patients");

        // stop waiting: no terminal answers
        terminal.Stop();
        // The terminal has been stopped, so this request gets no reply.
        sk.ClearAllHoken();
        sk.AddHokenStr(pe1, ho1);
        sk.ExportShikakuRequestXml(0);
        // -2 marks that no final notice came, which keeps it distinct from Wait's -1.
        int stopped = -2;
        // There is no Wait here, because the next line relies on this call returning while the
        // 60-second wait is still running.
        sk.ImportShikakuResultXmlCS(60000, 1, (w, l, m) => { if (l != XmlManager.XML_PROSESSING) stopped = l; });
        sk.StopWaitResultXml();
        // Half a second lets any notice from the stopped wait reach the handler before stopped is
        // read.
        Thread.Sleep(500);
        Show("stop waiting", stopped == -2 ? "stopped, no notice" : "notice " + stopped);

        // clean-ups: everything up to tomorrow
        string tomorrow = DateTime.Now.AddDays(1).ToString("yyyyMMdd");
        // Tomorrow's yyyyMMdd is a limit that every file of the run falls before. The clean-ups
        // run left to right, and the counts of files left in res, face and multi are printed after
        // them.
        Show("clean-ups", sk.ClearResFolder(tomorrow) + " " + sk.ClearFaceFolder(tomorrow) + " " + sk.ClearOCRFolder(tomorrow) + " " + sk.ClearMultiFolder(tomorrow) + " " + sk.ClearDelFile(tomorrow)
            + ", left " + Directory.GetFiles(root + "/res").Length + " " + Directory.GetFiles(root + "/face").Length + " " + Directory.GetFiles(root + "/multi").Length);
        // Exit is the last library call, made after every wait has ended.
        sk.Exit();
    }
}
