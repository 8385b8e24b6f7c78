// Stands in for the game's host (Unity with the BepInEx loader): loads the plug-in from its file as the
// loader does (config folder, each [BepInPlugin] type created, then Awake), builds a lobby of listed
// players and an ESC menu with one slider each, and runs frames with the keys, wheel and frame time
// given on the command line, printing every entry's and slider's position after each frame.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using BepInEx;
using HarmonyLib;
using Photon.Realtime;
using UnityEngine;

namespace MorePlayerListHost
{
    public static class Host
    {
        private const BindingFlags Members = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;

        public static List<BaseUnityPlugin> Load(string pluginFile, string configFolder)
        {
            Paths.ConfigPath = configFolder;
            var plugins = new List<BaseUnityPlugin>();
            foreach (Type type in Assembly.LoadFrom(pluginFile).GetTypes())
            {
                if (type.IsAbstract || !typeof(BaseUnityPlugin).IsAssignableFrom(type)
                    || type.GetCustomAttribute<BepInPlugin>() == null)
                    continue;
                var plugin = (BaseUnityPlugin)Activator.CreateInstance(type);
                Send(plugin, "Awake");
                plugins.Add(plugin);
            }
            return plugins;
        }

        // The lobby's entries, one per spot from 0.
        public static List<MenuPlayerListed> Lobby(int players)
        {
            var entries = new List<MenuPlayerListed>();
            for (int spot = 0; spot < players; spot++)
            {
                var entry = new MenuPlayerListed();
                typeof(MenuPlayerListed).GetField("listSpot", Members).SetValue(entry, spot);
                entries.Add(entry);
            }
            return entries;
        }

        // The ESC menu with one slider per player, laid out as the game does when the players change.
        public static MenuPageEsc EscMenu(int players)
        {
            var menu = new MenuPageEsc();
            var sliders = (Dictionary<Player, MenuSliderPlayerMicGain>)
                typeof(MenuPageEsc).GetField("playerMicGainSliders", Members).GetValue(menu);
            for (int i = 0; i < players; i++)
                sliders.Add(new Player(), new MenuSliderPlayerMicGain());
            Send(menu, "PlayerGainSlidersUpdate");
            return menu;
        }

        public static List<MenuSliderPlayerMicGain> Sliders(MenuPageEsc menu) =>
            ((Dictionary<Player, MenuSliderPlayerMicGain>)
                typeof(MenuPageEsc).GetField("playerMicGainSliders", Members).GetValue(menu)).Values.ToList();

        // One frame: input and frame time set, then each object's Update as the engine calls it.
        public static void Frame(IEnumerable<object> objects, IEnumerable<KeyCode> keysHeld, float wheel, float deltaTime)
        {
            Input.NextFrame(keysHeld, wheel);
            Time.deltaTime = deltaTime;
            foreach (object o in objects)
                Send(o, "Update");
        }

        private static void Send(object target, string message)
        {
            MethodInfo method = target.GetType().GetMethod(message, Members);
            try
            {
                method?.Invoke(target, null);
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
        }

        // MorePlayerListHost CONFIG_FOLDER PLAYERS [FRAME ...]
        // FRAME: what is held in that frame, joined by '+': key names (UpArrow, R, ...), wheel=N, dt=SECONDS;
        // '-' for nothing. The frame time is 0.02 s unless given.
        public static int Main(string[] args)
        {
            if (args.Length < 2 || !int.TryParse(args[1], out int players))
            {
                Console.Error.WriteLine("usage: MorePlayerListHost CONFIG_FOLDER PLAYERS [FRAME ...]  (FRAME: keys, wheel=N, dt=S joined by '+', or -)");
                return 2;
            }
            string pluginFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MorePlayerList.dll");
            Load(pluginFile, args[0]);
            Console.WriteLine("patched: " + string.Join(", ", Harmony.GetAllPatchedMethods()
                .Select(m => $"{m.DeclaringType.Name}.{m.Name}").OrderBy(n => n)));
            List<MenuPlayerListed> lobby = Lobby(players);
            MenuPageEsc esc = EscMenu(players);
            for (int f = 2; f < args.Length; f++)
            {
                var keys = new List<KeyCode>();
                float wheel = 0f, deltaTime = 0.02f;
                foreach (string part in args[f].Split('+').Where(p => p != "-" && p != ""))
                {
                    if (part.StartsWith("wheel="))
                        wheel = float.Parse(part.Substring(6), CultureInfo.InvariantCulture);
                    else if (part.StartsWith("dt="))
                        deltaTime = float.Parse(part.Substring(3), CultureInfo.InvariantCulture);
                    else
                        keys.Add((KeyCode)Enum.Parse(typeof(KeyCode), part, true));
                }
                Frame(lobby.Cast<object>().Append(esc), keys, wheel, deltaTime);
                Console.WriteLine($"frame {f - 1}: {args[f]}");
                for (int spot = 0; spot < lobby.Count; spot++)
                    Console.WriteLine($"  lobby spot {spot}: {lobby[spot].transform.localPosition}");
                List<MenuSliderPlayerMicGain> sliders = Sliders(esc);
                for (int i = 0; i < sliders.Count; i++)
                    Console.WriteLine($"  esc slider {i}: {sliders[i].transform.localPosition}");
            }
            return 0;
        }
    }
}
