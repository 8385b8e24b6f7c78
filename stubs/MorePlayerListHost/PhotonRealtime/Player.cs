// Stands in for Photon's realtime client (Photon.Realtime.Player): a player in the room, which the game
// uses as the key of its ESC menu's voice-volume sliders. MorePlayerList only needs the type.
namespace Photon.Realtime
{
    public class Player
    {
    }
}
