/*
 * Checks how installed games and packs are detected from the registry, and the key, release-date
 * and product-code types that describe them. Most tests build a GameData or a single GameDataType
 * inside Fixtures.OnUiThread and assert the names, install flags, paths and language names read
 * back. Some tests add or remove registry values, and they undo those changes in a finally block,
 * because the other tests read the same Sims 3 entries and expect them to be as the stub registry
 * first holds them.
 */
using System;
using System.Linq;
using Microsoft.Win32;
using S3PIWrapper.SimsGameData;
using S3PIWrapper.SimsGameData.DataTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;
using Xunit;

namespace LibraryTests
{
    /// <summary>004: games and packs detected from the registry, their lookups and keys.</summary>
    public class GameDataTests
    {
        /// <summary>
        /// Root of the per-product uninstall entries under HKLM; tests append a braced product GUID
        /// to reach one game's entry.
        /// </summary>
        private const string Uninstall = @"Software\Microsoft\Windows\CurrentVersion\Uninstall\";

        /// <summary>
        /// xUnit builds a new instance for every test, so the stub registry is put in place before
        /// each one.
        /// </summary>
        public GameDataTests() { Fixtures.UseStubRegistry(); }

        [Fact]
        public void Sims3_detects_both_installed_games_with_path_and_language()
        {
            Fixtures.OnUiThread(() =>
            {
                // Detection runs in the constructor; the stub registry is expected to yield
                // exactly the base game and World Adventures, in that order.
                GameData data = new GameData(GameType.Sims3);
                Assert.Equal(new[] { "The Sims 3", "The Sims 3 World Adventures" }, data.Sims3GameData.Select(g => g.Name));
                // Index 1 is World Adventures because of the order asserted just above.
                GameDataType wa = data.Sims3GameData[1];
                Assert.True(wa.GameMetrics.GameIsInstalled);
                Assert.Equal(@"C:\Program Files (x86)\Electronic Arts\The Sims 3 World Adventures", wa.GameMetrics.GamePath);
                // The numeric language code and its name are read from the same entry, so the test
                // expects them to agree.
                Assert.Equal(0x0409, wa.GameMetrics.GameLanguageCode);
                Assert.Equal("ENG_US", wa.GameMetrics.GameLanguageName);
                // Only the suffix is checked, so the test does not depend on where the documents
                // folder sits on the machine.
                Assert.EndsWith(@"\Electronic Arts\The Sims 3", data.Sims3GameInfo.GameDocumentsPath);
                // Core package paths are built under the game's install path, ending in Game\Bin.
                Assert.EndsWith(@"\Game\Bin\Gameplay.package", wa.CorePackages[0].PackageFullPath);
                // Asking for Sims 3 leaves the Sims 2 list empty rather than null.
                Assert.Empty(data.Sims2GameData);
            });
        }

        [Fact]
        public void A_game_found_by_name_reads_path_and_language_from_its_own_entry()
        {
            Fixtures.OnUiThread(() =>
            {
                // Builds one game straight from its type, base key and display name, without
                // GameData, and expects its metrics to come from the matching registry entry.
                GameDataType sims3 = new GameDataType(GameType.Sims3, new KeyType(ExpansionKeyType.Base, 0), "The Sims 3");
                Assert.Equal(@"C:\Program Files (x86)\Electronic Arts\The Sims 3", sims3.GameMetrics.GamePath);
                Assert.Equal("ENG_US", sims3.GameMetrics.GameLanguageName);
            });
        }

        [Fact]
        public void Sims2_reads_the_uninstall_string_and_maps_its_language_index_and_each_pack_its_own_entry()
        {
            Fixtures.OnUiThread(() =>
            {
                // The Sims 2 entry gets only an UninstallString; the game path asserted below is
                // that string's folder, with EAUninstall.exe dropped.
                using (RegistryKey game = Registry.LocalMachine.CreateSubKey(Uninstall + "{8AB8D458-939E-403F-0097-9BA1C1F013D5}"))
                    game.SetValue("UninstallString", @"C:\Games\The Sims 2\EAUninstall.exe");
                // Language index 3 under the EA GAMES key is expected to map to the name French.
                using (RegistryKey language = Registry.LocalMachine.CreateSubKey(@"Software\EA GAMES\The Sims 2\1.0"))
                    language.SetValue("Language", 3);
                // This pack entry has only a DisplayName, so it has no value to take a path from.
                using (RegistryKey familyFun = Registry.LocalMachine.CreateSubKey(Uninstall + "{6BDD9CE6-D0A6-478A-BAD3-BA6945E89EB0}"))
                    familyFun.SetValue("DisplayName", "The Sims 2 Family Fun Stuff");
                // The finally block removes all three keys even when an assertion fails, so later
                // tests see the registry unchanged.
                try
                {
                    GameData data = new GameData(GameType.Sims2);
                    GameDataType sims2 = data.Lookup(GameType.Sims2, "The Sims 2").GameData;
                    Assert.True(sims2.GameMetrics.GameIsInstalled);
                    Assert.Equal(@"C:\Games\The Sims 2", sims2.GameMetrics.GamePath);
                    Assert.Equal("French", sims2.GameMetrics.GameLanguageName);
                    // Installed without an UninstallString: no path; the next pack has its own codes.
                    GameDataType familyFun = data.Lookup(GameType.Sims2, "The Sims 2 Family Fun Stuff").GameData;
                    // The DisplayName entry alone is enough to count the pack as installed.
                    Assert.True(familyFun.GameMetrics.GameIsInstalled);
                    Assert.Null(familyFun.GameMetrics.GamePath);
                    // A pack with no entry created here reads as not installed, and the lookup
                    // still returns it rather than failing.
                    Assert.False(data.Lookup(GameType.Sims2, "The Sims 2 Glamour Life Stuff").GameData.GameMetrics.GameIsInstalled);
                }
                finally
                {
                    Registry.LocalMachine.DeleteSubKeyTree(Uninstall + "{6BDD9CE6-D0A6-478A-BAD3-BA6945E89EB0}");
                    Registry.LocalMachine.DeleteSubKeyTree(Uninstall + "{8AB8D458-939E-403F-0097-9BA1C1F013D5}");
                    // Deleting the whole EA GAMES tree also removes the language key set above.
                    Registry.LocalMachine.DeleteSubKeyTree(@"Software\EA GAMES");
                }
            });
        }

        [Fact]
        public void A_game_without_InstallLocation_still_counts_as_installed()
        {
            Fixtures.OnUiThread(() =>
            {
                // World Adventures' uninstall entry, which the stub registry already holds.
                string key = Uninstall + "{BA26FFA5-6D47-47DB-BE56-34C357B5F8CC}";
                string path;
                // Opened writable so the value can be deleted; the old value is kept in path to
                // restore it afterwards.
                using (RegistryKey wa = Registry.LocalMachine.OpenSubKey(key, true))
                {
                    path = (string)wa.GetValue("InstallLocation");
                    wa.DeleteValue("InstallLocation");
                }
                try
                {
                    // Key ExpansionPackType with number 1 is expected to resolve to World
                    // Adventures.
                    GameDataType game = new GameData(GameType.Sims3).Lookup(GameType.Sims3, new KeyType(ExpansionKeyType.ExpansionPackType, 1)).GameData;
                    Assert.Equal("The Sims 3 World Adventures", game.Name);
                    Assert.True(game.GameMetrics.GameIsInstalled);
                    // With InstallLocation gone the game still counts as installed but has no
                    // path.
                    Assert.Null(game.GameMetrics.GamePath);
                }
                finally
                {
                    // Puts InstallLocation back so the other Sims 3 tests still find the path they
                    // assert.
                    using (RegistryKey wa = Registry.LocalMachine.OpenSubKey(key, true)) wa.SetValue("InstallLocation", path);
                }
            });
        }

        [Fact]
        public void Lookup_by_key_and_by_name_and_the_unsupported_game_type()
        {
            Fixtures.OnUiThread(() =>
            {
                GameData data = new GameData(GameType.Sims3);
                Assert.Equal("The Sims 3 World Adventures", data.Lookup(GameType.Sims3, new KeyType(ExpansionKeyType.ExpansionPackType, 1)).GameData.Name);
                // The optional third KeyType argument only changes UniqueKey, as the key test
                // shows, so a base key carrying "BASE" still finds the base game.
                Assert.Equal("The Sims 3", data.Lookup(GameType.Sims3, new KeyType(ExpansionKeyType.Base, 0, "BASE")).GameData.Name);
                // Name lookup matches on part of the name regardless of case: "world" finds "The
                // Sims 3 World Adventures".
                Assert.Equal("The Sims 3 World Adventures", data.Lookup(GameType.Sims3, "world").GameData.Name);
                // A name with no match returns a game named Unspecified instead of null or an
                // exception.
                Assert.Equal("Unspecified", data.Lookup(GameType.Sims3, "Pets").GameData.Name);
                // GameType.all is refused by Lookup, and GameType.none by the GameData
                // constructor, both with NotSupportedException.
                Assert.Throws<NotSupportedException>(() => data.Lookup(GameType.all, "world"));
                Assert.Throws<NotSupportedException>(() => new GameData(GameType.none));
            });
        }

        [Fact]
        public void Keys_release_dates_and_product_codes_read_as_documented()
        {
            Fixtures.OnUiThread(() =>
            {
                // With a suffix, UniqueKey joins the code and the suffix with an underscore (EP1 +
                // WA gives EP1_WA), while LookupCode keeps only EP1.
                KeyType wa = new KeyType(ExpansionKeyType.ExpansionPackType, 1, "WA");
                Assert.Equal("EP1_WA", wa.Key.UniqueKey);
                Assert.Equal("EP1", wa.Key.LookupCode);
                // Without a suffix, ToString and UniqueKey give the two-letter prefix for the key
                // kind followed by the number: SP2, SC0, UN3.
                Assert.Equal("SP2", new KeyType(ExpansionKeyType.StuffPackType, 2).ToString());
                Assert.Equal("SC0", new KeyType(ExpansionKeyType.StoreContentType, 0).Key.UniqueKey);
                Assert.Equal("UN3", new KeyType(ExpansionKeyType.UnknownType, 3).Key.UniqueKey);
                // ToString(indent) puts each region's date on its own line, after a newline and
                // the indent.
                Assert.Equal("\n\tNA: 11/17/2009\n\tEU: 11/20/2009", new ExpansionReleaseDate(new DateTime(2009, 11, 17), new DateTime(2009, 11, 20)).ToString("\t"));
                // A release date built with no dates prints as Unspecified.
                Assert.Equal("Unspecified", new ExpansionReleaseDate().ToString());
                // ProductCode upper-cases the GUID text and wraps it in braces.
                Assert.Equal("{BA26FFA5-6D47-47DB-BE56-34C357B5F8CC}", new ProductGuidType("ba26ffa5-6d47-47db-be56-34c357b5f8cc").ProductCode);
            });
        }
    }
}
