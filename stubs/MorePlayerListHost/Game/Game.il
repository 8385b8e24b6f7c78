// Stands in for the game's own assembly: the lobby's player entry (MenuPlayerListed), the ESC menu
// (MenuPageEsc) and its voice-volume slider (MenuSliderPlayerMicGain), with the members MorePlayerList
// uses. Written in IL so that the bodies of MenuPlayerListed.Update and MenuPageEsc.PlayerGainSlidersUpdate
// hold their instructions at the indices the plug-in's transpilers edit; the nops stand for the game's
// own code before each placement. The comments give instruction indices.
.assembly extern mscorlib { .publickeytoken = (B7 7A 5C 56 19 34 E0 89) .ver 4:0:0:0 }
.assembly extern UnityEngine { .ver 0:0:0:0 }
.assembly extern PhotonRealtime { .ver 0:0:0:0 }
.assembly 'Assembly-CSharp' { .ver 0:0:0:0 }
.module 'Assembly-CSharp.dll'

.class public auto ansi beforefieldinit MenuSliderPlayerMicGain extends [UnityEngine]UnityEngine.MonoBehaviour
{
  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    call instance void [UnityEngine]UnityEngine.MonoBehaviour::.ctor()
    ret
  }
}

// One player's entry in the lobby list, placed by its spot: X 0, Y -(spot * 32).
.class public auto ansi beforefieldinit MenuPlayerListed extends [UnityEngine]UnityEngine.MonoBehaviour
{
  .field private int32 listSpot

  .method private hidebysig instance void Update() cil managed
  {
    .maxstack 5
    // 0..264
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop
    ldarg.0                                 // 265
    call instance class [UnityEngine]UnityEngine.Transform [UnityEngine]UnityEngine.Component::get_transform()
    ldc.r4 0.0                              // 267: X
    ldarg.0
    ldfld int32 MenuPlayerListed::listSpot
    neg
    ldc.i4.s 32                             // 271: row spacing
    mul                                     // 272: Y as int
    conv.r4
    ldc.r4 0.0
    newobj instance void valuetype [UnityEngine]UnityEngine.Vector3::.ctor(float32, float32, float32)
    callvirt instance void class [UnityEngine]UnityEngine.Transform::set_localPosition(valuetype [UnityEngine]UnityEngine.Vector3)
    ret
  }

  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    call instance void [UnityEngine]UnityEngine.MonoBehaviour::.ctor()
    ret
  }
}

// The ESC menu with one voice-volume slider per player in the room.
.class public auto ansi beforefieldinit MenuPageEsc extends [UnityEngine]UnityEngine.MonoBehaviour
{
  .field private class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain> playerMicGainSliders

  .method private hidebysig instance void Update() cil managed
  {
    ret
  }

  // Places the sliders in a column, in the dictionary's order: X 20, Y -(index * 20).
  .method private hidebysig instance void PlayerGainSlidersUpdate() cil managed
  {
    .maxstack 5
    .locals init (class MenuSliderPlayerMicGain[] sliders, int32 i)
    // 0..52
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop
    ldarg.0                                 // 53
    ldfld class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain> MenuPageEsc::playerMicGainSliders
    callvirt instance int32 class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain>::get_Count()
    newarr MenuSliderPlayerMicGain
    stloc.0
    ldarg.0
    ldfld class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain> MenuPageEsc::playerMicGainSliders
    callvirt instance class [mscorlib]System.Collections.Generic.Dictionary`2/ValueCollection<!0, !1> class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain>::get_Values()
    ldloc.0
    ldc.i4.0
    callvirt instance void class [mscorlib]System.Collections.Generic.Dictionary`2/ValueCollection<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain>::CopyTo(!1[], int32)
    ldloc.0                                 // 64: no sliders, nothing to place
    ldlen
    brfalse RET                             // 66
    ldc.i4.0
    stloc.1
    br COND
  LOOP:                                     // 70..87
    nop nop nop nop nop nop nop nop nop nop
    nop nop nop nop nop nop nop nop
    ldloc.0                                 // 88
    ldloc.1
    ldelem.ref
    callvirt instance class [UnityEngine]UnityEngine.Transform [UnityEngine]UnityEngine.Component::get_transform()
    ldc.r4 20.0                             // 92: X
    ldc.r4 20.0                             // 93: row spacing
    ldloc.1
    conv.r4
    mul
    neg
    nop                                     // 98
    ldc.r4 0.0                              // 99
    newobj instance void valuetype [UnityEngine]UnityEngine.Vector3::.ctor(float32, float32, float32)
    callvirt instance void class [UnityEngine]UnityEngine.Transform::set_localPosition(valuetype [UnityEngine]UnityEngine.Vector3)
    ldloc.1
    ldc.i4.1
    add
    stloc.1
  COND:
    ldloc.1
    ldloc.0
    ldlen
    conv.i4
    blt LOOP
  RET:
    ret
  }

  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    newobj instance void class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain>::.ctor()
    stfld class [mscorlib]System.Collections.Generic.Dictionary`2<class [PhotonRealtime]Photon.Realtime.Player, class MenuSliderPlayerMicGain> MenuPageEsc::playerMicGainSliders
    ldarg.0
    call instance void [UnityEngine]UnityEngine.MonoBehaviour::.ctor()
    ret
  }
}
