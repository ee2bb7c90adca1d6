/*
 * Checks environment detection and environment-specific values. One fact writes values under the
 * current user and the 64-bit local machine hive, reads them back through CapeSystem, and removes
 * them in finally. The others cover EnvTypeUtils conversions and the per-environment value
 * containers, including their XML form.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;
using Evvovo.Cape.Common.Env;
using Evvovo.Cape.Common.Env.Impl;
using Evvovo.Cape.Common.Env.Util;
using Microsoft.Win32;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    public class EnvTest
    {
        [Fact]
        public void EnvironmentAndSetupAreReadFromTheRegistry()
        {
            // The values are written before CapeSystem is read. Once Environment has been read, a
            // later Initialize call throws InvalidOperationException.
            using (var user = Registry.CurrentUser.CreateSubKey("Software\\CAPE"))
            using (var userEnv = Registry.CurrentUser.CreateSubKey("Environment"))
            using (var hkLM = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
            using (var machine = hkLM.CreateSubKey("Software\\CAPE"))
            {
                user.SetValue("CAPE_ENV", "T");
                user.SetValue("Language", "de-DE");
                userEnv.SetValue("vCAPEMode", "standard");
                machine.SetValue("Location", "/opt/cape");
                machine.SetValue("ProdEnvironmentColor", "Orange");
            }
            try
            {
                var env = CapeSystem.Environment;
                // CAPE_ENV "T" yields EnvType.Test, Language "de-DE" becomes the culture name, and
                // ToString gives the type name.
                Assert.Equal(EnvType.Test, env.Type);
                Assert.Equal("de-DE", env.Language.Name);
                Assert.Equal("Test", env.ToString());
                Assert.Throws<InvalidOperationException>(() => CapeSystem.Initialize(new CapeEnvironment(EnvType.Development)));

                var setup = CapeSystem.Setup;
                // The color Orange is expected to give a Productive setup that includes prerelease
                // packages. With vCAPEMode set in the user environment, Virtualized is true, and
                // the setup renders as "vORANGE".
                Assert.Equal(EnvType.Productive, setup.SetupType);
                Assert.True(setup.IncludePrereleasePackages);
                Assert.True(setup.Virtualized);
                Assert.Equal("/opt/cape", setup.Location);
                Assert.Equal("vORANGE", setup.ToString());
            }
            finally
            {
                // Passing false means absent keys or values don't throw, so cleanup still runs
                // when setup failed partway.
                Registry.CurrentUser.DeleteSubKeyTree("Software\\CAPE", false);
                using (var userEnv = Registry.CurrentUser.OpenSubKey("Environment", true))
                    userEnv.DeleteValue("vCAPEMode", false);
                using (var hkLM = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                    hkLM.DeleteSubKeyTree("Software\\CAPE", false);
            }
        }

        [Fact]
        public void EnvTypeConversions()
        {
            // Parse accepts a one-letter key or a type name in any case, and yields Unknown for
            // anything else. Unknown has no key.
            Assert.Equal(EnvType.Test, EnvTypeUtils.Parse("G"));
            Assert.Equal(EnvType.Development, EnvTypeUtils.Parse("development"));
            Assert.Equal(EnvType.Unknown, EnvTypeUtils.Parse("x"));
            Assert.Equal("P", EnvTypeUtils.GetKey(EnvType.Productive));
            Assert.Null(EnvTypeUtils.GetKey(EnvType.Unknown));
            Assert.Equal("Productive", EnvTypeUtils.ToString(EnvType.Productive));
            Assert.Equal("Unknown", EnvTypeUtils.ToString(EnvType.Unknown));
            bool prerelease;
            Assert.Equal(EnvType.Development, EnvTypeUtils.FromColor("GREEN", out prerelease));
            Assert.Equal("RED", EnvTypeUtils.ToColor(EnvType.Productive, false));
            // A null color translates to "???".
            Assert.Equal("???", EnvTypeUtils.TranslateColor(null, CultureInfo.InvariantCulture));
        }

        [Fact]
        public void EnvValuesFallBackAndRoundTripAsXml()
        {
            var value = new EnvString();
            value[EnvType.Unknown] = "default";
            value[EnvType.Test] = "test";
            // An environment without its own entry falls back to the Unknown entry.
            Assert.Equal("default", value[EnvType.Productive]);

            var serializer = new XmlSerializer(typeof(EnvString));
            var writer = new StringWriter();
            serializer.Serialize(writer, value);
            // Each entry serializes as an Item element whose env attribute holds the one-letter
            // key, for example "T" for Test.
            Assert.Contains("<Item env=\"T\">test</Item>", writer.ToString());
            var read = (EnvString)serializer.Deserialize(new StringReader(writer.ToString()));
            Assert.Equal("test", read[EnvType.Test]);
            Assert.Equal("default", read[EnvType.Development]);
            // Removing the Unknown entry removes the fallback, so a Development lookup then yields
            // null.
            Assert.True(read.Remove(EnvType.Unknown));
            Assert.Null(read[EnvType.Development]);
            // An EnvValue built from one value returns it for any environment.
            Assert.Equal(5, new EnvValue<int>(5)[EnvType.Test]);
        }
    }
}
