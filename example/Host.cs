// Does the engine's part for the game's scripts: builds the node tree that the main scene holds,
// sets its exported members, runs frames and feeds input from the commands a player types.
using System;
using System.Globalization;
using System.Linq;
using Godot;

public class Host
{
    /// <summary>
    /// Run turns seconds into whole frames of 1/60 s, for example "wait 0.2" gives Math.Round(12) =
    /// 12 frames, and "wait 0.001" rounds to 0 frames and runs nothing.
    /// </summary>
    private const int FramesPerSecond = 60;
    /// <summary>
    /// Only these names are accepted by a tap or a hold; any other word falls through to the
    /// unknown command message.
    /// </summary>
    private static readonly string[] actions = { "move_up", "move_right", "move_down", "move_left", "interact", "mute" };

    public readonly SceneTree Tree = new();
    /// <summary>
    /// Every path given to Get is relative to this node, so "Player/Area2D" means main's child
    /// Player and then its child Area2D.
    /// </summary>
    private readonly Node main = new Node2D { Name = "Node2D" };

    public Host()
    {
        // Scripts that instantiate these two scene paths get a bare TextureRect as an order icon
        // and a FloatingText, because PackedScene.Instantiate only looks the path up in this
        // table.
        PackedScene.Scenes["res://Scenes/Order.tscn"] = () => new TextureRect();
        PackedScene.Scenes["res://Scenes/FloatLabel.tscn"] = () => new FloatingText();

        // With Always, CanProcess stops its walk up the tree at UI, so UI and its Inherit children
        // still run while Tree.Paused is set, as on the start and game over screens.
        var ui = Add(main, new UI { Name = "UI", ProcessMode = Node.ProcessModeEnum.Always });
        Add(ui, new Label { Name = "Score", Text = "Score: 0" });
        Add(ui, new VBoxContainer { Name = "Orders" });
        Add(ui, new Label { Name = "GameOver", Text = "Game Over", Visible = false });
        // Screen reads every child of UI/Node2D as a Label, so floating texts the scripts add here
        // must stay labels.
        Add(Add(ui, new Node2D { Name = "Node2D" }), new FloatingText());
        // Set writes a field found by reflection, so the name must match a field of the script
        // exactly, or GetField returns null and SetValue throws.
        ui.Set("startScreen", Add(ui, new PanelContainer { Name = "StartScreen" }));
        ui.Set("numget", Add(ui, new AnimatedSprite2D { Name = "numget" }));
        ui.Set("combo", Add(ui, new Label { Name = "Combo" }));
        ui.Set("pumpkins", Add(ui, new Label { Name = "Pumpkins" }));
        Add(main, new AudioStreamPlayer { Name = "Music" });
        Add(main, new Sound { Name = "Sound" });
        Add(main, new CarveUI { Name = "CarveUI" });
        var orders = Add(main, new Orders { Name = "Orders" });
        // The timer starts in its own _Ready, which only runs once main joins the tree at the end
        // of the constructor.
        Add(orders, new Timer { Name = "OrderTimer", WaitTime = 8, Autostart = true });
        orders.Set("progressBar", Add(ui, new TextureProgressBar { Name = "ProgressBar" }));

        var player = Add(main, new Player { Name = "Player" });
        Add(player, new Area2D { Name = "Area2D" });
        Add(player, new Sprite2D { Name = "Sprite2D" });
        player.Set("animatedSprite", Add(player, new AnimatedSprite2D { Name = "AnimatedSprite2D" }));
        var carvingTable = Add(main, new Table { Name = "CarvingTable" });
        // Both tables are the same script, and this flag alone makes one of them the carving
        // table.
        carvingTable.Set("isCarvingTable", true);
        Add(carvingTable, new Sprite2D { Name = "Pumpkin" });
        player.Set("carvingTable", carvingTable);
        player.Set("sellingTable", Add(main, new Table { Name = "SellingTable" }));
        // These two areas have no script; they exist so "enter Pumpkins" and "enter Candles" can
        // name them.
        Add(main, new Area2D { Name = "Pumpkins" });
        Add(main, new Area2D { Name = "Candles" });

        // Enter readies children before their parent, and it runs only here, so every _Ready sees
        // the whole tree and the values set above.
        Tree.Root.AddChild(main);
    }

    private static T Add<T>(Node parent, T child) where T : Node
    {
        parent.AddChild(child);
        return child;
    }

    public T Get<T>(string path) where T : Node => main.GetNode<T>(path);

    private void Run(double seconds)
    {
        // The bound is rounded once per seconds value, so fractions of a frame never accumulate.
        for (int frame = 0; frame < (int)Math.Round(seconds * FramesPerSecond); frame++)
            Tree.Frame(1.0 / FramesPerSecond);
    }

    // An action name taps it for one frame; hold ACTION SECONDS; enter/exit NAME; wait SECONDS.
    public void Command(string line)
    {
        // Dropping empty entries makes a blank or all-space line an empty array, whose
        // FirstOrDefault is null and hits the do-nothing case.
        string[] words = line.Split(' ', StringSplitOptions.RemoveEmptyEntries);
        // The invariant culture makes "0.2" parse the same on every machine, and a word that is
        // not a number throws FormatException.
        double Seconds(int index) => double.Parse(words[index], CultureInfo.InvariantCulture);
        Area2D playerArea = Get<Area2D>("Player/Area2D");
        switch (words.FirstOrDefault())
        {
            case null:
                break;
            // Each when guard checks the word count, so "wait" with no number goes to default
            // instead of indexing past the array.
            case "wait" when words.Length == 2:
                Run(Seconds(1));
                break;
            case "hold" when words.Length == 3 && actions.Contains(words[1]):
                // ActionPress counts from the next frame, so the first frame of Run sees the
                // action as just pressed and the later ones only as pressed.
                Input.ActionPress(words[1]);
                Run(Seconds(2));
                Input.ActionRelease(words[1]);
                break;
            case "enter" when words.Length == 2:
                // The named area is looked up from main, and an unknown name throws before
                // anything is emitted.
                playerArea.EmitAreaEntered(Get<Area2D>(words[1]));
                break;
            case "exit" when words.Length == 2:
                playerArea.EmitAreaExited(Get<Area2D>(words[1]));
                break;
            // A tap lasts exactly one frame: pressed, one 1/60 s frame, released.
            case string action when words.Length == 1 && actions.Contains(action):
                Input.ActionPress(action);
                Run(1.0 / FramesPerSecond);
                Input.ActionRelease(action);
                break;
            default:
                Console.WriteLine($"unknown command: {line}");
                break;
        }
    }

    // What the screen shows.
    public string Screen()
    {
        // A missing resource shows as "none", so an empty hand or table prints cleanly.
        static string Path(Resource resource) => resource?.ResourcePath ?? "none";
        string Shown(string path) => Get<CanvasItem>(path).Visible ? "shown" : "hidden";
        var sprite = Get<AnimatedSprite2D>("Player/AnimatedSprite2D");
        // Cast throws if any child of UI/Orders is not a TextureRect.
        var orders = Get<Node>("UI/Orders").GetChildren().Cast<TextureRect>()
            .Select(order => $"[{Path(order.Texture)} {order.TooltipText.Trim()}]");
        var texts = Get<Node>("UI/Node2D").GetChildren().Cast<Label>().Select(label => label.Text.Trim());
        return string.Join("\n",
            $"{Get<Label>("UI/Score").Text} | progress: {Get<TextureProgressBar>("UI/ProgressBar").Value:0}% | orders: {string.Join(" ", orders)}",
            $"carrying: {Path(Get<Sprite2D>("Player/Sprite2D").Texture)} | carving table: {Path(Get<Sprite2D>("CarvingTable/Pumpkin").Texture)}",
            $"start screen: {Shown("UI/StartScreen")} | game over: {Shown("UI/GameOver")} | {Get<Label>("UI/Combo").Text} | {Get<Label>("UI/Pumpkins").Text}",
            $"floating: {string.Join(" ", texts)}",
            $"sound: {Path(Get<Sound>("Sound").Stream)} | music: {Get<AudioStreamPlayer>("Music").VolumeDb} dB | animation: {sprite.Animation}{(sprite.FlipH ? " flipped" : "")} | force: {Get<Player>("Player").AppliedForce}");
    }
}
