/*
 * Covers the settings side of the scheduled-flight upload. It reads working folders from the
 * ServerStrings registry key and a customer's settings file found under those folders. It also
 * tests an import definition's rules for choosing a parser and cleaning field values. Each test
 * instance works in its own temporary folder, created in the constructor and removed in Dispose,
 * and the customer test also deletes the settings folder it made. The settings manager is reached
 * through its Instance, so folders and loaded settings are shared across its calls.
 */
using System;
using System.IO;
using Microsoft.Win32;
using SelnoTix.Domain.ASUploadScheduleFlight.Adapter;
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using SelnoTix.Domain.ASUploadScheduleFlight.Exceptions;
using SelnoTix.Domain.ASUploadScheduleFlight.Manager;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.UploadScheduleFlight
{
    [Collection(Installation.Collection)]
    public class UploadSettingsTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per instance keeps each test's files apart.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "p056", Guid.NewGuid().ToString("N"));

        public UploadSettingsTests()
        {
            Directory.CreateDirectory(root);
        }

        public void Dispose()
        {
            Directory.Delete(root, true);
        }

        // The folders come from HKLM ServerStrings; a customer's UploadSettings.xml gives its parser
        // and input files, is read again once it changed, and must name the customer of its folder.
        [Fact]
        public void CustomerUploadSettingsAreReadFromItsFolder()
        {
            // Writing under HKLM needs rights to the machine hive; the three values point every
            // root into the temporary tree.
            using (RegistryKey strings = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\SERVERSTRINGS"))
            {
                strings.SetValue("UPLOADSCHEDFTPROOT", Path.Combine(Path.GetTempPath(), "p056", "ftp"));
                strings.SetValue("UPLOADSCHEDWORKROOT", Path.Combine(Path.GetTempPath(), "p056", "work"));
                strings.SetValue("UPLOADSCHEDSETTINGSROOT", Path.Combine(Path.GetTempPath(), "p056", "settings"));
            }
            EWorkingFolders folders = MUploadSettingsManager.Instance.Folders;
            string customer = "C" + Guid.NewGuid().ToString("N").Substring(0, 5);
            // The settings file path is derived from the customer id, so its folder has to be
            // created before writing.
            string file = folders.GetSettingsFileName(customer);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, "<UploadSettings><CustomerICAO>" + customer + "</CustomerICAO><PPSName>PPS-DEMO</PPSName><FileParserType>UploadSchedFlight_v2</FileParserType>" +
                                    "<FileParserExe>parse.exe</FileParserExe><MaxDayRollBackups>3</MaxDayRollBackups><InputFileNames><InputFile>sched.csv</InputFile></InputFileNames></UploadSettings>");
            try
            {
                EUploadSettings settings = MUploadSettingsManager.Instance.GetUploadSettings(customer);
                Assert.Equal(EUploadSettings.ParserType.UploadSchedFlight_v2, settings.ParserProgramType);
                // An input file name is resolved into the customer's folder under the upload path.
                Assert.Equal(Path.Combine(folders.UploadPath, customer, "sched.csv"), Assert.Single(settings.InputFileNames));
                // The parser executable is looked up in the Parsers folder under the settings
                // root.
                Assert.Equal(Path.Combine(folders.SettingsPath, "Parsers", "parse.exe"), settings.ParserProgramPath);
                // An unchanged file gives back the same settings object.
                Assert.Same(settings, MUploadSettingsManager.Instance.ReloadSettings(settings));

                File.WriteAllText(file, File.ReadAllText(file).Replace("<CustomerICAO>" + customer, "<CustomerICAO>XXXX"));
                // Moving the write time a minute ahead marks the file as changed even if both
                // writes fall within one timestamp tick. The reload then fails because the ICAO no
                // longer names the folder's customer.
                File.SetLastWriteTime(file, DateTime.Now.AddMinutes(1));
                Assert.Throws<UploadException>(() => MUploadSettingsManager.Instance.ReloadSettings(settings));
            }
            finally
            {
                // Removes the customer's settings folder whatever the outcome.
                Directory.Delete(Path.GetDirectoryName(file), true);
            }
        }

        // An import definition's rule tree picks the parser by type and cleans a field's value by
        // its extract, remove, replace, insert and trim rules in that order.
        [Fact]
        public void ImportRulesCleanFieldValues()
        {
            string file = Path.Combine(root, "import.xml");
            File.WriteAllText(file, "<Definition><Parsers type=\"list\"><Parser><ParserType>csv</ParserType><Separator>;</Separator></Parser>" +
                                    "<Parser><ParserType>fixed</ParserType></Parser></Parsers>" +
                                    "<Line><Extract><Type>Left</Type><Length>8</Length></Extract><Remove>-</Remove>" +
                                    "<Replace><Search>X</Search><Replace>Y</Replace></Replace>" +
                                    "<Insert><TextFromUploadSettings>CustomerIcao</TextFromUploadSettings><StartIndex>1</StartIndex></Insert><Trim>*</Trim></Line></Definition>");
            var import = new MImportDefinition(file, new EUploadSettings { CustomerId = "EDDF" });

            // The parser type is matched without regard to case, so CSV finds csv, while an
            // unknown type yields null.
            dynamic parser = import.GetParser(import.Definitions, "CSV");
            Assert.Equal(";", (string)parser.Separator);
            Assert.Null(import.GetParser(import.Definitions, "XML"));
            // Traced: Left 8 gives A-B1X2X*, removing - gives AB1X2X*, and X to Y gives AB1Y2Y*.
            // Inserting EDDF at start index 1 puts it first, so the index counts from 1, and
            // trimming * leaves EDDFAB1Y2Y.
            Assert.Equal("EDDFAB1Y2Y", (string)import.ModifyStringValue("A-B1X2X*-rest", import.Definitions.Line));
            // A missing definition file throws a plain Exception.
            Assert.Throws<Exception>(() => new MImportDefinition(Path.Combine(root, "none.xml"), null));
        }
    }
}
