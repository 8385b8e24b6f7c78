/*
 * Runs after each Esc menu page Update and lets the player nudge the per-player mic gain sliders
 * with the arrow keys. It reads the page's private slider dictionary and remembers the first local
 * position seen for each Player in a static map shared by all pages. Each frame it then either
 * shifts every slider by that frame's input or, while the reset key is held, puts each slider back
 * at its remembered position.
 */
using HarmonyLib;
using UnityEngine;
using System.Collections.Generic;
using System.Reflection.Emit;
using Photon.Realtime;

namespace MorePlayerList
{
    [HarmonyPatch(typeof(MenuPageEsc), "Update")] 
    public static class EscPlayerList_Update
    {
        public static void Postfix(MenuPageEsc __instance)
        {
            Dictionary<Player, MenuSliderPlayerMicGain> sliders = Traverse.Create(__instance).Field("playerMicGainSliders").GetValue<Dictionary<Player, MenuSliderPlayerMicGain>>();

            if (sliders == null || sliders.Count == 0)
                return;

            foreach (var kvp in sliders)
            {
                if (kvp.Value == null)
                    continue;

                // Only the first position seen is stored, so later moves never change the point
                // that reset returns to.
                if (!initialPositions.ContainsKey(kvp.Key))
                {
                    initialPositions[kvp.Key] = kvp.Value.transform.localPosition;
                }
            }

            // The speed is 100 units per second: a 0.02 s frame gives 2 units, and holding both
            // opposite arrows cancels to zero.
            float moveAmount = 100f * Time.deltaTime;
            Vector3 input = Vector3.zero;

            switch (MorePlayerList.EscMenu_List_Type.Value)
            {
                case MorePlayerList.EscMenu_ListType.Split:
                    if (Input.GetKey(KeyCode.RightArrow)) input.x += moveAmount;
                    if (Input.GetKey(KeyCode.LeftArrow)) input.x -= moveAmount;
                    break;

                case MorePlayerList.EscMenu_ListType.Integration:
                    if (Input.GetKey(KeyCode.UpArrow)) input.y += moveAmount;
                    if (Input.GetKey(KeyCode.DownArrow)) input.y -= moveAmount;
                    break;
            }

            // Reset is checked first, so arrow input is ignored while the key is held, and sliders
            // without a stored position stay put.
            if (Input.GetKey(MorePlayerList.EscMenu_ResetKey.Value))
            {
                foreach (var kvp in sliders)
                {
                    if (kvp.Value == null)
                        continue;

                    if (initialPositions.TryGetValue(kvp.Key, out Vector3 pos))
                    {
                        kvp.Value.transform.localPosition = pos;
                    }
                }
            }
            else
            {
                foreach (var kvp in sliders)
                {
                    if (kvp.Value == null)
                        continue;

                    kvp.Value.transform.localPosition += input;
                }
            }
        }

        private static Dictionary<Player, Vector3> initialPositions = new Dictionary<Player, Vector3>();
    }

}
