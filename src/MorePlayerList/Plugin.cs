/*
 * Registers the plugin's settings, then uses Harmony to change where the lobby player list and the
 * Esc menu mic gain sliders are placed. Awake binds the config entries, checks the lobby list type
 * and calls PatchAll, which applies each [HarmonyPatch] class in the assembly, including the Esc
 * Update postfix. Two transpilers splice calls into the game's layout methods at fixed instruction
 * indices. The static helpers they call read the config entries each time they run. In scroll mode
 * the lobby helpers keep one static offset shared by all listed players.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using BepInEx;
using BepInEx.Configuration;
using BepInEx.Logging;
using HarmonyLib;
using Photon.Realtime;
using UnityEngine;

namespace MorePlayerList
{
    [BepInPlugin("zalleno.MorePlayerList", "MorePlayerList", "0.9.94")]
    public class MorePlayerList : BaseUnityPlugin
    {
        /// <summary>
        /// Assigned from the plugin Logger in Awake, so it is null before Awake runs.
        /// </summary>
        internal static ManualLogSource mls;
        private readonly Harmony harmony = new Harmony("zalleno.MorePlayerList");
        public static ConfigEntry<Lobby_ListType> Lobby_List_Type;
        public static ConfigEntry<EscMenu_ListType> EscMenu_List_Type;
        public static ConfigEntry<bool> Enable_logging;
        public static ConfigEntry<KeyCode> EscMenu_ResetKey;
        public static ConfigEntry<KeyCode> Scroll_ResetKey;
        public static ConfigEntry<float> Scroll_Mousescrollspeed;
        public static ConfigEntry<float> Scroll_Uparrowspeed;
        public static ConfigEntry<float> Scroll_Downarrowspeed;
        public static ConfigEntry<int> Scroll_Yinterval;
        public static ConfigEntry<int> Custom_offsetplayer;
        public static ConfigEntry<int> Custom_Xoffset;
        public static ConfigEntry<int> Custom_Yoffset;
        public static ConfigEntry<int> Custom_Yinterval;

        /// <summary>
        /// Selects the rules used by the lobby helpers below: Default and Large use fixed numbers,
        /// while Scroll and Custom read their own config sections.
        /// </summary>
        public enum Lobby_ListType
        {
            Default,
            Large,
            Scroll,
            Custom,
        }

        /// <summary>
        /// Split switches both Esc helpers to -220 once ten or more players are present, while
        /// Integration keeps fixed values; the Update postfix also uses this setting to choose the
        /// arrow axis.
        /// </summary>
        public enum EscMenu_ListType
        {
            Split,
            Integration,
        }

        private void Awake()
        {
            // Each Bind returns the entry for a section and key, creating it with the given
            // default if the config file lacks it; the entries are static so the patch helpers can
            // read them without a plugin instance.
            Lobby_List_Type = Config.Bind(
                "Settings",
                "Lobby ListType",
                Lobby_ListType.Default,
                "ListType used in the lobby"
            );
            EscMenu_List_Type = Config.Bind(
                "Settings",
                "EscMenu ListType",
                EscMenu_ListType.Split,
                "ListType used in the escmenu"
            );
            Enable_logging = Config.Bind(
                "Settings",
                "Enable logging",
                false,
                "Enable logging or not"
            );
            EscMenu_ResetKey = Config.Bind(
                "EscMenu Settings",
                "EscMenu reset key",
                KeyCode.R,
                "Key to reset the ESC menu scroll"
            );
            Scroll_ResetKey = Config.Bind(
                "Scroll Type Settings",
                "Scroll reset key",
                KeyCode.R,
                "Key to reset the scroll the lobby"
            );
            Scroll_Mousescrollspeed = Config.Bind(
                "Scroll Type Settings",
                "Mouse scroll speed",
                1f,
                "Scroll speed for mouse scrolling for Scroll Type"
            );
            Scroll_Uparrowspeed = Config.Bind(
                "Scroll Type Settings",
                "Up arrow speed",
                1f,
                "Scroll speed for upward scrolling for Scroll Type"
            );
            Scroll_Downarrowspeed = Config.Bind(
                "Scroll Type Settings",
                "Down arrow speed",
                1f,
                "Scroll speed for downward scrolling for Scroll Type"
            );
            Scroll_Yinterval = Config.Bind(
                "Scroll Type Settings",
                "Y interval",
                32,
                "Interval of the Y-coordinate for Scroll Type"
            );
            
            // With the default of 0, every list spot is at or past the threshold, so the Custom X
            // and Y offsets apply to all players.
            Custom_offsetplayer = Config.Bind(
                "Custom Type Settings",
                "offset player",
                0,
                "Number of people to whom the offset applies for Custom Type"
            );
            Custom_Xoffset = Config.Bind(
                "Custom Type Settings",
                "X offset",
                0,
                "Offset of the X-coordinate for Custom Type"
            );
            Custom_Yoffset = Config.Bind(
                "Custom Type Settings",
                "Y offset",
                0,
                "Offset of the Y-coordinate for Custom Type"
            );
            Custom_Yinterval = Config.Bind(
                "Custom Type Settings",
                "Y interval",
                32,
                "Interval of the Y-coordinate for Custom Type"
            );

            mls = Logger;
            mls.LogInfo(
                """


                 ▐▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▀▌ 
                 ▐ ▄█▄ ▄█▄  ▄█▀█▄  █▀▀█▒ █▀▀▀    █▀▀█▒ █▒    ▅▀▀█▒ █▒ █▒ █▀▀▀  █▀▀█▒ ▌ 
                 ▐ █▒█ █ █▒ █▒  █▒ █▀█▀  █▅▅▒    █▀▀   █▒    █▄▄█▒ ▀█▀   █▅▅▒  █▀█▀  ▌ 
                 ▐ █▒ █▒ █▒ ▀█▄█▀  █▒ █▒ █▄▄▄▒   █▒    █▄▄▄▒ █▒ █▒  █▒   █▄▄▄▒ █▒ █▒ ▌ 
                 ▐                                                                   ▌ 
                 ▐   ▅████▅    ▅████▅   █▒    ▀█▀▀  ▅▀▀▅▒ ▀█▀▀▒   ▅████▅    ▅████▅   ▌ 
                 ▐  █ ◍██ ◍█  █ ◍██ ◍█  █▒     █▒   ▀▅▅▒   █▒    █◍ ██◍ █  █ ◍██ ◍█  ▌ 
                 ▐  ████████  ████████  █▄▄▄  ▄█▄▄  ▅▄▄█▒  █▒    ████████  ████████  ▌ 
                 ▐▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▄▌ 

                """
            );
            mls.LogInfo("Starting MorePlayerList...");
            mls.LogInfo($"MorePlayerList:Config: List Type = {Lobby_List_Type.Value}");
            mls.LogInfo($"MorePlayerList:Config: Scroll reset key = {Scroll_ResetKey.Value}");
            // A value outside the enum in the config file would match no case in the helpers, so
            // it is replaced with Default before any patch runs.
            if (!Enum.IsDefined(typeof(Lobby_ListType), Lobby_List_Type.Value))
            {
                mls.LogError($"MorePlayerList: [List Type] setting is incorrect!!!");
                Lobby_List_Type.Value = Lobby_ListType.Default;
            }
            // Runs last so that every config entry is bound before a patched method can read it.
            harmony.PatchAll();
        }
    }

    [HarmonyPatch(typeof(MenuPlayerListed), "Update")]
    public class LobbyPlayerList_Patch
    {
        /// <summary>
        /// Shared by every MenuPlayerListed instance and kept across frames; GetScrollValue
        /// accumulates into it.
        /// </summary>
        private static float scroll_value;

        static IEnumerable<CodeInstruction> Transpiler(IEnumerable<CodeInstruction> instructions)
        {
            // Indices refer to this list as it changes. Replacing index 267 with two instructions
            // grows the list by one, so 272 is the instruction that was at 271 before editing. The
            // later inserts then build one contiguous run ending in Add.
            var instructionList = instructions.ToList();
            // MenuPlayerListed.Update
            instructionList.RemoveAt(267);
            // The instance and the GetXvalue call take the place of the removed instruction,
            // leaving a float from the config-driven layout.
            instructionList.Insert(267, new CodeInstruction(OpCodes.Ldarg_0));
            instructionList.Insert(
                268,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(LobbyPlayerList_Patch), nameof(GetXvalue))
                )
            );
            // GetYInterval takes no argument, so no Ldarg_0 is pushed before this call.
            instructionList.RemoveAt(272);
            instructionList.Insert(
                272,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(LobbyPlayerList_Patch), nameof(GetYInterval))
                )
            );
            // The value on the stack here is converted to float because IL Add needs both operands
            // to match the float from GetYOffset.
            instructionList.Insert(274, new CodeInstruction(OpCodes.Conv_R4));
            instructionList.Insert(275, new CodeInstruction(OpCodes.Ldarg_0));
            instructionList.Insert(
                276,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(LobbyPlayerList_Patch), nameof(GetYOffset))
                )
            );
            // Leaves a single float, the earlier value plus the per-spot Y offset, for the
            // instructions that follow.
            instructionList.Insert(277, new CodeInstruction(OpCodes.Add));
            return instructionList;
        }

        /// <summary>
        /// Reads the private listSpot field by reflection on every call. With Default, spot 12 gets
        /// 340 while spot 3 falls through to 0; Scroll always returns 0.
        /// </summary>
        public static float GetXvalue(MenuPlayerListed __instance)
        {
            FieldInfo fieldInfo_listSpot = AccessTools.Field(typeof(MenuPlayerListed), "listSpot");
            int listSpot = (int)fieldInfo_listSpot.GetValue(__instance);

            switch (MorePlayerList.Lobby_List_Type.Value)
            {
                case MorePlayerList.Lobby_ListType.Default:
                    if (listSpot >= 10)
                        return 340;
                    break;

                case MorePlayerList.Lobby_ListType.Large:
                    if (listSpot >= 7)
                        return 340;
                    break;

                case MorePlayerList.Lobby_ListType.Scroll:
                    return 0;

                case MorePlayerList.Lobby_ListType.Custom:
                    // Custom uses the configured threshold and X offset, and spots below the
                    // threshold get 0.
                    if (listSpot >= MorePlayerList.Custom_offsetplayer.Value)
                        return MorePlayerList.Custom_Xoffset.Value;
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Default and Large are fixed at 20 and 30, while Scroll and Custom return their config
        /// values, both defaulting to 32. The trailing 32 is reached only for a value that no case
        /// matches.
        /// </summary>
        public static int GetYInterval()
        {
            switch (MorePlayerList.Lobby_List_Type.Value)
            {
                case MorePlayerList.Lobby_ListType.Default:
                    return 20;

                case MorePlayerList.Lobby_ListType.Large:
                    return 30;

                case MorePlayerList.Lobby_ListType.Scroll:
                    return MorePlayerList.Scroll_Yinterval.Value;

                case MorePlayerList.Lobby_ListType.Custom:
                    return MorePlayerList.Custom_Yinterval.Value;
            }

            return 32;
        }

        /// <summary>
        /// Uses the same listSpot read as GetXvalue. Large gives every spot an offset, 5 before
        /// spot 7 and 305 from spot 7 on, while Default adds 200 only from spot 10.
        /// </summary>
        public static float GetYOffset(MenuPlayerListed __instance)
        {
            FieldInfo fieldInfo_listSpot = AccessTools.Field(typeof(MenuPlayerListed), "listSpot");
            int listSpot = (int)fieldInfo_listSpot.GetValue(__instance);

            switch (MorePlayerList.Lobby_List_Type.Value)
            {
                case MorePlayerList.Lobby_ListType.Default:
                    if (listSpot >= 10)
                        return 200;
                    break;

                case MorePlayerList.Lobby_ListType.Large:
                    if (listSpot >= 7)
                    {
                        return 305;
                    }

                    return 5;
                case MorePlayerList.Lobby_ListType.Scroll:
                    // Returns the shared accumulated offset after this call has updated it.
                    return GetScrollValue(listSpot);

                case MorePlayerList.Lobby_ListType.Custom:
                    if (listSpot >= MorePlayerList.Custom_offsetplayer.Value)
                        return MorePlayerList.Custom_Yoffset.Value;
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Each call adds this frame's input to the shared scroll_value, divided by the spot
        /// number. For example, a mouse axis of 0.1 at speed 1 and spot 2 adds 0.1*200*1/2 = 10.
        /// Every call adds again, so within a frame the total grows by the increments of all calls
        /// made.
        /// </summary>
        public static float GetScrollValue(int listSpot)
        {
            // Spot 0 is treated as 1 so the divisions below never divide by zero.
            if (listSpot == 0)
                    listSpot = 1;

            float mouseScroll = Input.GetAxis("Mouse ScrollWheel");
            scroll_value +=
                (mouseScroll * 200f * MorePlayerList.Scroll_Mousescrollspeed.Value) / listSpot;

            if (Input.GetKey(KeyCode.UpArrow))
                scroll_value +=
                    (3f * MorePlayerList.Scroll_Uparrowspeed.Value) / listSpot;
            if (Input.GetKey(KeyCode.DownArrow))
                scroll_value -=
                    (3f * MorePlayerList.Scroll_Downarrowspeed.Value) / listSpot;

            // GetKeyDown is true only in the frame the key goes down, so the reset happens once
            // per press and discards input added earlier in this call.
            if (Input.GetKeyDown(MorePlayerList.Scroll_ResetKey.Value))
                scroll_value = 0;

            return scroll_value;
        }
    }

    [HarmonyPatch(typeof(MenuPageEsc), "PlayerGainSlidersUpdate")]
    public class EscPlayerList_Patch
    {
        /// <summary>
        /// Indices shift as the list changes: removing three at 64 shortens it by three. Replacing
        /// index 89 with two instructions then moves the next original instruction to 91, which is
        /// swapped for the GetYInterval call.
        /// </summary>
        static IEnumerable<CodeInstruction> Transpiler(IEnumerable<CodeInstruction> instructions)
        {
            var instructionList = instructions.ToList();
            // MenuPageEsc.PlayerGainSlidersUpdate
            instructionList.RemoveRange(64, 3);
            instructionList.RemoveAt(89);
            instructionList.Insert(89, new CodeInstruction(OpCodes.Ldarg_0));
            instructionList.Insert(
                90,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(EscPlayerList_Patch), nameof(GetXvalue))
                )
            );
            instructionList.RemoveAt(91);
            instructionList.Insert(
                91,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(EscPlayerList_Patch), nameof(GetYInterval))
                )
            );
            // This GetYInterval returns float, unlike the lobby version, and no Conv_R4 is inserted
            // before this Add.
            instructionList.Insert(97, new CodeInstruction(OpCodes.Ldarg_0));
            instructionList.Insert(
                98,
                new CodeInstruction(
                    OpCodes.Call,
                    AccessTools.Method(typeof(EscPlayerList_Patch), nameof(GetYOffset))
                )
            );
            // Adds the GetYOffset result to the float already on the stack, leaving one value for
            // the following instructions.
            instructionList.Insert(99, new CodeInstruction(OpCodes.Add));
            return instructionList;
        }

        /// <summary>
        /// Reads the private slider dictionary by reflection and uses its count as the player
        /// count. Split gives -220 once ten or more players are present and 20 otherwise, while
        /// Integration always gives 20.
        /// </summary>
        public static float GetXvalue(MenuPageEsc __instance)
        {
            FieldInfo fieldInfo_playerMicGainSliders =
                AccessTools.Field(typeof(MenuPageEsc), "playerMicGainSliders");
            Dictionary<Photon.Realtime.Player, MenuSliderPlayerMicGain> playerMicGainSliders =
                (Dictionary<Photon.Realtime.Player, MenuSliderPlayerMicGain>)
                    fieldInfo_playerMicGainSliders.GetValue(__instance);
            int playerCount = playerMicGainSliders.Count;

            switch (MorePlayerList.EscMenu_List_Type.Value)
            {
                case MorePlayerList.EscMenu_ListType.Split:
                    if (playerCount >= 10)
                        return -220;
                    return 20;

                case MorePlayerList.EscMenu_ListType.Integration:
                    return 20;
            }
            return 0;
        }

        /// <summary>
        /// Returns the same 20 for either list type.
        /// </summary>
        public static float GetYInterval()
        {
            return 20;
        }

        /// <summary>
        /// Mirrors GetXvalue's count check: Split gives -220 with ten or more players and -20
        /// otherwise, while Integration always gives -20.
        /// </summary>
        public static float GetYOffset(MenuPageEsc __instance)
        {
            FieldInfo fieldInfo_playerMicGainSliders =
                AccessTools.Field(typeof(MenuPageEsc), "playerMicGainSliders");
            Dictionary<Photon.Realtime.Player, MenuSliderPlayerMicGain> playerMicGainSliders =
                (Dictionary<Photon.Realtime.Player, MenuSliderPlayerMicGain>)
                    fieldInfo_playerMicGainSliders.GetValue(__instance);
            int playerCount = playerMicGainSliders.Count;

            switch (MorePlayerList.EscMenu_List_Type.Value)
            {
                case MorePlayerList.EscMenu_ListType.Split:
                    if (playerCount >= 10)
                        return -220;
                    return -20;
                
                case MorePlayerList.EscMenu_ListType.Integration:
                    return -20;
            }
            return 0;
        }
    }
}
