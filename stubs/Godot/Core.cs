// Stand-in for part of the Godot engine's C# API, which cannot be had here: only what the game's
// scripts call and what a host needs to do the engine's part. A resource is its path; nothing is
// loaded, drawn or played.
using System;
using System.Collections.Generic;

namespace Godot;

public static class GD
{
    public static void Print(params object[] what) => Console.WriteLine(string.Concat(what));

    public static T Load<T>(string path) where T : Resource, new() => new T { ResourcePath = path };
}

public class Resource
{
    public string ResourcePath { get; set; } = "";
}

public class Texture2D : Resource { }

public class AudioStream : Resource { }

public class PackedScene : Resource
{
    // Scene files are not read: the host registers what each one holds.
    public static readonly Dictionary<string, Func<Node>> Scenes = new();

    public Node Instantiate() => Scenes[ResourcePath]();
}

public record struct Vector2(float X, float Y)
{
    public static Vector2 Zero => new(0, 0);

    public readonly Vector2 Normalized()
    {
        float length = MathF.Sqrt(X * X + Y * Y);
        return length == 0 ? this : new(X / length, Y / length);
    }

    public static Vector2 operator +(Vector2 a, Vector2 b) => new(a.X + b.X, a.Y + b.Y);

    public static Vector2 operator *(Vector2 v, float scale) => new(v.X * scale, v.Y * scale);

    public override readonly string ToString() => $"({X:0.##}, {Y:0.##})";
}

public class RandomNumberGenerator
{
    public float Randf() => Random.Shared.NextSingle();
}

[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
public sealed class ExportAttribute : Attribute
{
}

public static class Input
{
    // The frame now running; an action pressed before it counts as just pressed during it.
    internal static ulong Frame;
    private static readonly Dictionary<string, ulong> pressedIn = new();

    public static bool IsActionPressed(string action) => pressedIn.ContainsKey(action);

    public static bool IsActionJustPressed(string action) =>
        pressedIn.TryGetValue(action, out ulong frame) && frame == Frame;

    public static void ActionPress(string action) => pressedIn.TryAdd(action, Frame + 1);

    public static void ActionRelease(string action) => pressedIn.Remove(action);
}
