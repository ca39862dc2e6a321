using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace Brains8sc移行ツール.Tests
{
    public class StartPageTests : IDisposable
    {
        readonly Site site = new Site();
        Wizard w;

        public void Dispose()
        {
            w?.Dispose();
            site.Dispose();
        }

        [Fact]
        public void Defaults_ComeFromTheUpdatersRegistryKeyAndDrsIni()
        {
            w = new Wizard();
            Assert.Equal(site.Drs, w.Ctl<TextBox>("txtDrsDir").Text);
            Assert.Equal(site.LogDir, w.Ctl<TextBox>("txtLogDir").Text);
            Assert.Equal(site.BackupDir, w.Ctl<TextBox>("txtBackupDir").Text);
        }
    }
}
