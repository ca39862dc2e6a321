/*
 * Checks the version lookup of the drug master through the COM object. The constructor writes
 * masver.dbf with two KUSURI generations, dated in the Cvisit encoding, plus empty table files in
 * a fresh working folder. The test then asks for pools by date, by table name and by neighbour.
 */
using System;
using System.IO;
using System.Reflection;
using CyteRio;
using Microsoft.VisualBasic;
using PantbLib;
using Xunit;

namespace Interop.CyteRio.Tests
{
    // The version objects of the master database, reached as the parts reach them (ProgId OLEMAS32.DrsOleDbMain)
    // and used through CyteRio's interface: the pool of a generation by date, by table, and the one before.
    public class MasVerTests : IDisposable
    {
        readonly string dir = Path.Combine(Path.GetTempPath(), "cyterio-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Kept so Dispose can restore the working directory before deleting the folder.
        /// </summary>
        readonly string cwd = Environment.CurrentDirectory;

        /// <summary>
        /// Month steps of 256 and days of 8, so dates order as integers: 2024-04-01 is
        /// (39*12+3)*256+8 = 120584, and 2024-03-31 is (39*12+2)*256+248 = 120568.
        /// </summary>
        static int Cvisit(int y, int m, int d) { return ((y - 1985) * 12 + m - 1) * 256 + d * 8; }

        public MasVerTests()
        {
            Directory.CreateDirectory(dir);
            // The tables below are created by bare file names, so they land in this folder.
            Environment.CurrentDirectory = dir;
            // The current KUSURI row has no VERCHAR and two comma-separated index names in quotes;
            // the KUMAS row names a table that is never created.
            Table("masver.dbf", "KIND C 10,TBLNAME C 12,VERCHAR C 4,STARTDATE N 8,ENDDATE N 8,NDXNAMES C 160",
                "KIND KUSURI,TBLNAME kusuri15.dbf,VERCHAR 15,STARTDATE " + Cvisit(2023, 4, 1) + ",ENDDATE " + Cvisit(2024, 3, 31) + ",NDXNAMES ku15idcod.ndx",
                "KIND KUSURI,TBLNAME kusuri.dbf,STARTDATE " + Cvisit(2024, 4, 1) + ",ENDDATE " + Cvisit(2099, 12, 31) + ",NDXNAMES \"ku_idcod.ndx,ku_idyom.ndx\"",
                "KIND KUMAS,TBLNAME ku_maste.dbf,STARTDATE " + Cvisit(2024, 4, 1) + ",ENDDATE " + Cvisit(2099, 12, 31));
            Table("kusuri15.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1");
            Table("kusuri.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1");
        }

        static void Table(string name, string fields, params string[] rows)
        {
            DbfTable.Create(name, fields);
            DbfTable t = DbfTable.Open(Path.GetFullPath(name));
            foreach (string row in rows)
            {
                byte[] rec = t.Blank();
                t.Apply(rec, row);
                t.Write(0, rec);
            }
            t.Release();
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = cwd;
            Directory.Delete(dir, true);
        }

        [Fact]
        public void GetPool_GivesTheGenerationInForceOnTheDateAndGetPrevPoolTheOneBefore()
        {
            object dbMain = Interaction.CreateObject("OLEMAS32.DrsOleDbMain");
            var masVer = (IDrsOleMasVerKusuri)dbMain.GetType().InvokeMember("CreateObject", BindingFlags.InvokeMethod, null, dbMain, new object[] { "DrsOleMasVerKusuri" });

            var current = (OLEMAS32.Pool)masVer.GetPool(Cvisit(2024, 6, 1));
            Assert.Equal("kusuri.dbf", current.GetTblName());
            // The blank VERCHAR of the current generation comes back as an empty string.
            Assert.Equal("", current.GetVerChar());
            Assert.Equal(Cvisit(2024, 4, 1), current.StartDate);
            Assert.Equal("ku_idyom.ndx", current.GetNdxName(2));
            Assert.Equal("", current.GetNdxName(3));

            var before = (OLEMAS32.Pool)masVer.GetPrevPool(current);
            Assert.Equal("kusuri15.dbf", before.GetTblName());
            Assert.Equal("15", before.GetVerChar());
            // 2024-03-31 is the ENDDATE of the older generation, and it still counts as in force.
            Assert.Equal("kusuri15.dbf", ((OLEMAS32.Pool)masVer.GetPool(Cvisit(2024, 3, 31))).GetTblName());
            Assert.Null(masVer.GetPrevPool(before));
            // The upper-case name still finds kusuri15.dbf.
            Assert.Equal("kusuri.dbf", ((OLEMAS32.Pool)masVer.GetNextPool(masVer.GetPoolWithTblName("KUSURI15.DBF"))).GetTblName());
            // No generation starts before 2023-04-01, so an earlier date gets null.
            Assert.Null(masVer.GetPool(Cvisit(2023, 3, 31)));
            Assert.Equal((sbyte)0, masVer.IfTableExist("ku_maste.dbf"));
        }
    }
}
