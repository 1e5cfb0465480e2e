using Godot;
using System.Collections.Generic;

public partial class Sound : AudioStreamPlayer
{
    private static Sound _sound;
	public override void _Ready() {
        _sound = this;
    }

    /// <summary>
    /// A Sound node must be ready before this is called.
    /// </summary>
    public static void PlaySound(string sound) {
        AudioStream audioStream = GD.Load<AudioStream>("res://Audio/" + sound + ".mp3");
        _sound.Stream = audioStream;
        _sound.Play();
    }	

    private static Dictionary<string, string> soundPaths = new Dictionary<string, string> {
        {"cut", "res://Audio/cut.mp3" },
        {"wrong", "res://Audio/wrong.mp3" },
        {"right", "res://Audio/right.mp3" }
    };
}
