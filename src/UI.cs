/*
 * Runs the on-screen layer: the tree stays paused on load until the "interact" action starts play,
 * then the layer shows the score, a column of order icons and, at game over, final stats. The
 * instance stores itself in a static field so static methods called from other classes can reach
 * its exported nodes, so _Ready must run before any of them.
 */
using System.Collections.Generic;
using Godot;

public partial class UI : CanvasLayer{
	static string orderIconScene = "res://Scenes/Order.tscn";

	public static List<string> lanternVarietySprites = new List<string>{
		"res://Textures/Pumpkins/lantern-0.png",
		"res://Textures/Pumpkins/lantern-1.png",
		"res://Textures/Pumpkins/lantern-2.png",
		"res://Textures/Pumpkins/lantern-3.png",
	};

	public static List<string> carvedVarietySprites = new List<string>{
		"res://Textures/Pumpkins/carved-0.png",
		"res://Textures/Pumpkins/carved-1.png",
		"res://Textures/Pumpkins/carved-2.png",
		"res://Textures/Pumpkins/carved-3.png",
	};

	private static List<string> tooltipTexts = new List<string>();

	/// <summary>
	/// Turns pattern values 0–3 into arrow glyphs; any other value throws while tooltips are built.
	/// </summary>
	public static Dictionary<int, string> arrowMap = new Dictionary<int, string>{
			{0, "↑ "},
			{1, "→ "},
			{2, "↓ "},
			{3, "← "}
		};


	static UI ui;
	static PackedScene packedIcon;

	static Label scoreLabel;
	static VBoxContainer orderDisplay;
    [Export] PanelContainer startScreen;
	bool itsover = false;
    [Export] AnimatedSprite2D numget;
    [Export] Label combo, pumpkins;


    public override void _Ready(){
		GetTree().Paused = true;
		ui = this;
		scoreLabel = GetNode<Label>("Score");
		packedIcon = GD.Load<PackedScene>(orderIconScene);
		orderDisplay = GetNode<VBoxContainer>("Orders");
		// Builds one tooltip from each of the first four Orders.orderPatterns entries, so tooltip
		// n matches sprite n.
		for (int n = 0; n < 4; n++){
			string arrowPattern = "";
			foreach(int pattern in Orders.orderPatterns[n]){
				arrowPattern += arrowMap[pattern];
			}
			tooltipTexts.Add(arrowPattern);
		}
	}

	// Called every frame. 'delta' is the elapsed time since the previous frame.
	public override void _Process(double delta)
	{
        // itsover stops the start key from unpausing the game once GameOver has paused it.
        if (GetTree().Paused && !itsover){
            if (Input.IsActionJustPressed("interact")){
                StartGame();
            }
        }
    }

    private void StartGame(){
        startScreen.Visible = false;
        GetTree().Paused = false;

	}

	public static void RefreshScore(){
		scoreLabel.Text = $"Score: {Player.player.score}";
	}

	public static void RefreshOrders(){
	}

	/// <summary>
	/// lanternVariant must be 0–3, or the list lookups throw.
	/// </summary>
	public static void AddOrder(int lanternVariant){
		TextureRect newIcon = packedIcon.Instantiate() as TextureRect;
		newIcon.Texture = GD.Load<Texture2D>(lanternVarietySprites[lanternVariant]);
		newIcon.TooltipText = tooltipTexts[lanternVariant];
		orderDisplay.AddChild(newIcon);
	}

	public static void RemoveOrder(){
		// Takes the oldest order, since AddOrder appends; QueueFree frees it only at frame end, so
		// a second call in the same frame gets the same icon.
		TextureRect firstOrder = orderDisplay.GetChild<TextureRect>(0);

		firstOrder.QueueFree();

    }

	public static void GameOver(){
		ui.GetTree().Paused = true;
		ui.GetNode<Label>("GameOver").Visible = true;
		// show the best combo and total pumpkins
		ui.combo.Text = $"Longest Combo: {Table.bestCombo}";
		ui.pumpkins.Text = $"Total Pumpkins Sold: {Table.pumpkinsSold}";
		Sound.PlaySound("gameover");
		ui.itsover = true;
	}

	public static void Numget(){
		RandomNumberGenerator rng = new RandomNumberGenerator();
		// Each axis gets a random scale from 0 to 0.4.
		ui.numget.Scale = new Vector2 (rng.Randf()*0.4f, rng.Randf() * 0.4f);
		ui.numget.RotationDegrees = rng.Randf() * 360;
	}

}
