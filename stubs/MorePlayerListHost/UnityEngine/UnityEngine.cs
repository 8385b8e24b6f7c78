// Stands in for Unity's UnityEngine: the members MorePlayerList and the game's menus use (Vector3,
// Component.transform, Transform.localPosition, MonoBehaviour, KeyCode, Input, Time). Input and Time
// hold what the host sets for the current frame: the keys held, the mouse wheel and the frame time.
using System.Collections.Generic;

namespace UnityEngine
{
    public struct Vector3
    {
        public float x;
        public float y;
        public float z;

        public Vector3(float x, float y, float z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        public static Vector3 zero => new Vector3(0f, 0f, 0f);

        public static Vector3 operator +(Vector3 a, Vector3 b) => new Vector3(a.x + b.x, a.y + b.y, a.z + b.z);

        public override string ToString() => $"({x:F2}, {y:F2}, {z:F2})";
    }

    public class Transform
    {
        public Vector3 localPosition { get; set; }
    }

    public class Component
    {
        public Transform transform { get; } = new Transform();
    }

    public class MonoBehaviour : Component
    {
    }

    // Unity's key numbers, so a config file may give a key by name or by number.
    public enum KeyCode
    {
        None = 0,
        Space = 32,
        A = 97, B, C, D, E, F, G, H, I, J, K, L, M, N, O, P, Q, R, S, T, U, V, W, X, Y, Z,
        UpArrow = 273,
        DownArrow = 274,
        RightArrow = 275,
        LeftArrow = 276,
    }

    public static class Input
    {
        private static HashSet<KeyCode> held = new HashSet<KeyCode>();
        private static HashSet<KeyCode> heldBefore = new HashSet<KeyCode>();
        private static float scrollWheel;

        // The host calls this at the start of each frame with the keys held and the wheel's movement.
        public static void NextFrame(IEnumerable<KeyCode> keysHeld, float mouseScrollWheel)
        {
            heldBefore = held;
            held = new HashSet<KeyCode>(keysHeld);
            scrollWheel = mouseScrollWheel;
        }

        public static bool GetKey(KeyCode key) => held.Contains(key);

        // True only in the frame the key went down.
        public static bool GetKeyDown(KeyCode key) => held.Contains(key) && !heldBefore.Contains(key);

        public static float GetAxis(string axisName) => axisName == "Mouse ScrollWheel" ? scrollWheel : 0f;
    }

    public static class Time
    {
        // Seconds since the last frame, set by the host for each frame.
        public static float deltaTime { get; set; }
    }
}
