using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using HarmonyLib;
using MorePlayerListHost;
using UnityEngine;
using Xunit;

namespace MorePlayerList.Tests
{
    // Each test starts the plug-in as the host example does: a config folder (with the file a user
    // edited, if any), the plug-in loaded from its file and woken, then frames of the lobby and ESC menu.
    public class PluginTests : IDisposable
    {
        private readonly string configFolder = Path.Combine(Path.GetTempPath(), "mpl-" + Guid.NewGuid().ToString("N"));
        private string ConfigFile => Path.Combine(configFolder, "zalleno.MorePlayerList.cfg");

        private string Load(string config = null)
        {
            // Each test is a fresh game start: the patches of an earlier load in this process go first.
            new Harmony("zalleno.MorePlayerList").UnpatchAll("zalleno.MorePlayerList");
            Directory.CreateDirectory(configFolder);
            if (config != null)
                File.WriteAllText(ConfigFile, config);
            TextWriter console = Console.Out;
            var log = new StringWriter();
            Console.SetOut(log);
            try
            {
                Host.Load(typeof(MorePlayerList).Assembly.Location, configFolder);
            }
            finally
            {
                Console.SetOut(console);
            }
            return log.ToString();
        }

        private static void Frame(IEnumerable<object> objects, string keys = "", float wheel = 0f, float deltaTime = 0.02f) =>
            Host.Frame(objects, keys.Split(new[] { '+' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(k => (KeyCode)Enum.Parse(typeof(KeyCode), k)), wheel, deltaTime);

        public void Dispose() => Directory.Delete(configFolder, true);

        [Fact]
        public void Load_WritesDefaultsLogsSettingsAndAppliesEveryPatch()
        {
            string log = Load();

            Assert.Contains("Starting MorePlayerList...", log);
            Assert.Contains("List Type = Default", log);
            Assert.Contains("Scroll reset key = R", log);
            Assert.DoesNotContain("[Error", log);
            string file = File.ReadAllText(ConfigFile);
            foreach (string entry in new[] { "Lobby ListType = Default", "EscMenu ListType = Split", "Enable logging = false",
                "EscMenu reset key = R", "Scroll reset key = R", "Mouse scroll speed = 1", "Up arrow speed = 1",
                "Down arrow speed = 1", "offset player = 0", "X offset = 0", "Y offset = 0", "Y interval = 32" })
                Assert.Contains(entry, file);
        }

        [Fact]
        public void Load_ListTypeOutsideEnum_LogsErrorAndFallsBackToDefault()
        {
            string log = Load("[Settings]\nLobby ListType = 7\n");

            Assert.Contains("[List Type] setting is incorrect!!!", log);
            Assert.Equal(MorePlayerList.Lobby_ListType.Default, MorePlayerList.Lobby_List_Type.Value);
            Assert.Contains("Lobby ListType = Default", File.ReadAllText(ConfigFile));
            List<MenuPlayerListed> lobby = Host.Lobby(11);
            Frame(lobby);
            Assert.Equal(340f, lobby[10].transform.localPosition.x);
        }

        // Y before the patch is -(spot * spacing); the patch adds the list type's offset.
        [Theory]
        [InlineData("Default", 9, 0f, -180f)]
        [InlineData("Default", 10, 340f, 0f)]
        [InlineData("Large", 0, 0f, 5f)]
        [InlineData("Large", 6, 0f, -175f)]
        [InlineData("Large", 7, 340f, 95f)]
        [InlineData("Custom", 1, 0f, -25f)]
        [InlineData("Custom", 2, 150f, -5f)]
        public void LobbyLayout_FollowsListTypeFromConfigFile(string listType, int spot, float x, float y)
        {
            Load($"[Settings]\nLobby ListType = {listType}\n[Custom Type Settings]\n" +
                "offset player = 2\nX offset = 150\nY offset = 45\nY interval = 25\n");
            List<MenuPlayerListed> lobby = Host.Lobby(spot + 1);

            Frame(lobby);

            Assert.Equal(x, lobby[spot].transform.localPosition.x);
            Assert.Equal(y, lobby[spot].transform.localPosition.y);
        }

        // One frame from 0 with spots 0, 1, 2: each entry adds its share divided by its spot (spot 0 by 1)
        // to the shared scroll value and is placed by the sum so far.
        [Theory]
        [InlineData("UpArrow", 0f, 3f, -26f, -56.5f)]
        [InlineData("DownArrow", 0f, -6f, -44f, -79f)]
        [InlineData("", 0.1f, 20f, 8f, -14f)]
        public void LobbyScroll_MovesEachFrameAndResetKeyReturnsToZero(string keys, float wheel, float y0, float y1, float y2)
        {
            Load("[Settings]\nLobby ListType = Scroll\n[Scroll Type Settings]\nDown arrow speed = 2\n");
            List<MenuPlayerListed> lobby = Host.Lobby(3);
            // Keys of an earlier test's last frame are released first, so that R goes down here.
            Frame(lobby);
            Frame(lobby, "R");

            Frame(lobby, keys, wheel);
            Assert.Equal(new[] { y0, y1, y2 }, lobby.Select(e => e.transform.localPosition.y));
            Frame(lobby, keys, wheel);
            Assert.NotEqual(y0, lobby[0].transform.localPosition.y);

            Frame(lobby, "R");
            Assert.Equal(new[] { 0f, -32f, -64f }, lobby.Select(e => e.transform.localPosition.y));
            // Held on a second frame, the reset key no longer acts.
            Frame(lobby, "R+UpArrow");
            Assert.Equal(new[] { 3f, -26f, -56.5f }, lobby.Select(e => e.transform.localPosition.y));
        }

        [Theory]
        [InlineData("Split", 10, -220f, -220f)]
        [InlineData("Split", 9, 20f, -20f)]
        [InlineData("Integration", 12, 20f, -20f)]
        public void EscLayout_SplitMovesTheListFromTenPlayers(string listType, int players, float x, float offset)
        {
            Load($"[Settings]\nEscMenu ListType = {listType}\n");

            List<MenuSliderPlayerMicGain> sliders = Host.Sliders(Host.EscMenu(players));

            for (int i = 0; i < players; i++)
            {
                Assert.Equal(x, sliders[i].transform.localPosition.x);
                Assert.Equal(offset - 20 * i, sliders[i].transform.localPosition.y);
            }
        }

        [Theory]
        [InlineData("Split", "LeftArrow", -50f, 0f)]
        [InlineData("Split", "RightArrow", 50f, 0f)]
        [InlineData("Split", "UpArrow", 0f, 0f)]
        [InlineData("Integration", "UpArrow", 0f, 50f)]
        [InlineData("Integration", "DownArrow", 0f, -50f)]
        [InlineData("Integration", "LeftArrow", 0f, 0f)]
        public void EscKeys_MoveSlidersByFrameTimeAndResetKeyRestoresThem(string listType, string key, float dx, float dy)
        {
            Load($"[Settings]\nEscMenu ListType = {listType}\n");
            MenuPageEsc esc = Host.EscMenu(3);
            List<MenuSliderPlayerMicGain> sliders = Host.Sliders(esc);
            Vector3[] first = sliders.Select(s => s.transform.localPosition).ToArray();

            Frame(new[] { esc }, key, deltaTime: 0.5f);
            Frame(new[] { esc }, key, deltaTime: 0.5f);
            for (int i = 0; i < 3; i++)
            {
                Assert.Equal(first[i].x + 2 * dx, sliders[i].transform.localPosition.x);
                Assert.Equal(first[i].y + 2 * dy, sliders[i].transform.localPosition.y);
            }

            Frame(new[] { esc }, key + "+R", deltaTime: 0.5f);
            Assert.Equal(first, sliders.Select(s => s.transform.localPosition));
        }
    }
}
