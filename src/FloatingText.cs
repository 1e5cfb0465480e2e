using Godot;

public partial class FloatingText : Label
{
	private Vector2 direction = new Vector2(-0.5f, -0.5f);
	private float speed = 100f;
	private float remainingDuration = 1.5f;

	private static string labelScene = "res://Scenes/FloatLabel.tscn";
	private static PackedScene packedLabel;
	private static Node2D container;

	// Called when the node enters the scene tree for the first time.
	public override void _Ready()
	{
		// Scene and container are stored statically by whichever label runs _Ready, so FloatText
		// only works once a FloatingText node has entered the tree.
		packedLabel = GD.Load<PackedScene>(labelScene);
		container = GetNode<Node2D>("/root/Node2D/UI/Node2D");
	}

	// Called every frame. 'delta' is the elapsed time since the previous frame.
	public override void _Process(double delta)
	{
		// Drifts up and left at 100 px/s for 1.5 s, about 106 px diagonally, then frees itself.
		Position += direction * speed * (float)delta;
		remainingDuration -= (float)delta;
		if (remainingDuration < 0)
			QueueFree();
	}

	public static void FloatText(string text)
	{
		FloatingText label = packedLabel.Instantiate() as FloatingText;
		label.Text = text;
		container.AddChild(label);
	}
}
