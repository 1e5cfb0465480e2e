// Stand-in for the Godot engine's node tree: a root, frames (physics, then process, then the
// frees queued during the frame), pause and process modes. No physics and no rendering.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Godot;

public class GodotObject
{
    // Sets a member by name, as the engine does with the values a scene gives exported members.
    public void Set(string property, object value) =>
        GetType().GetField(property, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
            .SetValue(this, value);
}

public class Node : GodotObject
{
    public enum ProcessModeEnum { Inherit, Always }

    private readonly List<Node> children = new();
    private Node parent;
    private SceneTree tree;

    public string Name { get; set; } = "";
    public ProcessModeEnum ProcessMode { get; set; }

    public virtual void _Ready() { }
    public virtual void _Process(double delta) { }
    public virtual void _PhysicsProcess(double delta) { }

    public SceneTree GetTree() => tree;

    public Node[] GetChildren() => children.ToArray();

    public T GetChild<T>(int index) where T : Node => (T)children[index];

    public void AddChild(Node node)
    {
        node.parent = this;
        children.Add(node);
        if (tree != null)
            node.Enter(tree);
    }

    public void QueueFree() => tree?.FreeQueue.Add(this);

    public T GetNode<T>(string path) where T : Node
    {
        bool absolute = path.StartsWith('/');
        Node node = absolute ? tree.Root : this;
        foreach (string name in path.Split('/', StringSplitOptions.RemoveEmptyEntries).Skip(absolute ? 1 : 0))
            node = node?.children.FirstOrDefault(child => child.Name == name);
        return node as T ?? throw new InvalidOperationException($"Node not found: {path}");
    }

    internal void Enter(SceneTree sceneTree)
    {
        tree = sceneTree;
        foreach (Node child in children.ToArray())
            child.Enter(sceneTree);
        _Ready();
    }

    internal void Free()
    {
        parent?.children.Remove(this);
        parent = null;
        tree = null;
    }

    internal IEnumerable<Node> SelfAndDescendants() => children.SelectMany(c => c.SelfAndDescendants()).Prepend(this);

    internal bool CanProcess()
    {
        Node node = this;
        while (node.ProcessMode == ProcessModeEnum.Inherit && node.parent != null)
            node = node.parent;
        return !tree.Paused || node.ProcessMode == ProcessModeEnum.Always;
    }
}

public class SceneTree
{
    internal readonly List<Node> FreeQueue = new();

    public SceneTree()
    {
        Root = new Node { Name = "root" };
        Root.Enter(this);
    }

    public Node Root { get; }
    public bool Paused { get; set; }

    // Runs one frame as the engine does: paused nodes skip their callbacks.
    public void Frame(double delta)
    {
        Input.Frame++;
        Node[] nodes = Root.SelfAndDescendants().ToArray();
        foreach (Node node in nodes.Where(n => n.CanProcess()))
            node._PhysicsProcess(delta);
        foreach (Node node in nodes.Where(n => n.CanProcess()))
            node._Process(delta);
        foreach (Node node in FreeQueue.Distinct().ToArray())
            node.Free();
        FreeQueue.Clear();
    }
}

public class Timer : Node
{
    public event Action Timeout;

    public double WaitTime { get; set; } = 1;
    public bool Autostart { get; set; }
    public double TimeLeft { get; private set; }

    public bool IsStopped() => TimeLeft <= 0;

    public void Start() => TimeLeft = WaitTime;

    public override void _Ready()
    {
        if (Autostart)
            Start();
    }

    // Counts down in process frames and starts over on each timeout.
    public override void _Process(double delta)
    {
        if (IsStopped())
            return;
        TimeLeft -= delta;
        if (TimeLeft <= 0)
        {
            Start();
            Timeout?.Invoke();
        }
    }
}

public class CanvasLayer : Node { }

public class CanvasItem : Node
{
    public bool Visible { get; set; } = true;
}

public class Node2D : CanvasItem
{
    public Vector2 Scale { get; set; } = new(1, 1);
    public float RotationDegrees { get; set; }
}

public class Sprite2D : Node2D
{
    public Texture2D Texture { get; set; }
}

public class AnimatedSprite2D : Node2D
{
    private bool playing;

    /// <summary>
    /// The animation starts as "idle" in this stub, unlike Godot, where an AnimatedSprite2D's
    /// animation is "default" until set.
    /// </summary>
    public string Animation { get; set; } = "idle";
    public bool FlipH { get; set; }

    public bool IsPlaying() => playing;

    public void Play(string name)
    {
        Animation = name;
        playing = true;
    }
}

public class Area2D : Node2D
{
    public event Action<Area2D> AreaEntered, AreaExited;

    // The physics engine's part: the host reports where an overlap starts and ends.
    public void EmitAreaEntered(Area2D area) => AreaEntered?.Invoke(area);

    public void EmitAreaExited(Area2D area) => AreaExited?.Invoke(area);
}

public class RigidBody2D : Node2D
{
    private Vector2 force;
    private ulong forceFrame;

    // No physics: the force applied in the current frame is kept for the host to show.
    public Vector2 AppliedForce => forceFrame == Input.Frame ? force : Vector2.Zero;

    /// <summary>
    /// Here the position argument is ignored, unlike Godot, where a force applied away from the
    /// centre also adds torque.
    /// </summary>
    public void ApplyForce(Vector2 force, Vector2? position = null)
    {
        this.force = AppliedForce + force;
        forceFrame = Input.Frame;
    }
}

public class Control : CanvasItem
{
    public Vector2 Position { get; set; }
    public string TooltipText { get; set; } = "";
}

public class Label : Control
{
    public string Text { get; set; } = "";
}

public class TextureRect : Control
{
    public Texture2D Texture { get; set; }
}

public class VBoxContainer : Control { }

public class PanelContainer : Control { }

public class TextureProgressBar : Control
{
    private double value;

    // Kept within the bar's range, 0 to 100.
    public double Value { get => value; set => this.value = Math.Clamp(value, 0, 100); }
}

public class AudioStreamPlayer : Node
{
    public AudioStream Stream { get; set; }
    public float VolumeDb { get; set; }

    /// <summary>
    /// Nothing plays in this stub, unlike Godot, which starts playing Stream.
    /// </summary>
    public void Play() { }
}
