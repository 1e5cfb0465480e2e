/*
 * Plays the game through Host with the same text commands a player types, then reads textures,
 * texts, sounds and forces back from nodes found by path. The constructor clears the scripts'
 * static fields before building a new Host, so each test starts from a fresh run. Helpers chain
 * the commands for the usual steps: fetching a pumpkin, cutting the front order's arrow pattern
 * and adding a candle. Tests run one at a time because the scripts' statics and Input's pressed
 * actions and frame count are shared by every Host.
 */
using System;
using System.Linq;
using System.Reflection;
using Godot;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Plays the game through the example's scene and frames, with the commands a player types.
public class GameTests
{
    /// <summary>
    /// Cut indexes this array with the keys of UI.arrowMap, so its order must match those keys.
    /// </summary>
    private static readonly string[] cuts = { "move_up", "move_right", "move_down", "move_left" };
    /// <summary>
    /// These are indexed by order variant and each arrow is followed by one space, which is why
    /// tooltip[2] is the second arrow in the tests below.
    /// </summary>
    private static readonly string[] tooltips = { "↓ → ↓ ↑ ↓ ← ↓ ", "↓ → ↑ ← ↓ ", "↑ ← ↓ ↑ → ↓ ", "← ↓ ↑ ← ↓ → " };
    private readonly Host game;

    // The scripts keep their state in statics, as in the engine: each test starts as a fresh run.
    public GameTests()
    {
        Orders.orders.Clear();
        Orders.timerScoreBonus = 0;
        Table.combo = Table.bestCombo = Table.pumpkinsSold = 0;
        game = new Host();
    }

    private void Do(params string[] commands)
    {
        foreach (string command in commands)
            game.Command(command);
    }

    private string SoundPlayed => game.Get<Sound>("Sound").Stream?.ResourcePath;
    private string Carried => game.Get<Sprite2D>("Player/Sprite2D").Texture?.ResourcePath;
    private string OnCarvingTable => game.Get<Sprite2D>("CarvingTable/Pumpkin").Texture?.ResourcePath;
    private string Score => game.Get<Label>("UI/Score").Text;
    private Vector2 Force => game.Get<Player>("Player").AppliedForce;
    private AnimatedSprite2D PlayerSprite => game.Get<AnimatedSprite2D>("Player/AnimatedSprite2D");
    private TextureRect[] Icons => game.Get<Node>("UI/Orders").GetChildren().Cast<TextureRect>().ToArray();
    private FloatingText[] Floating => game.Get<Node>("UI/Node2D").GetChildren().Cast<FloatingText>().ToArray();

    /// <summary>
    /// Each arrow is matched to the arrowMap entry whose trimmed value equals it, and the move at
    /// that key is tapped for one frame, so "↓ → " gives two taps; an arrow with no entry makes
    /// First throw.
    /// </summary>
    private void Cut(string tooltip)
    {
        foreach (string arrow in tooltip.Split(' ', StringSplitOptions.RemoveEmptyEntries))
            Do(cuts[UI.arrowMap.First(pair => pair.Value.Trim() == arrow).Key]);
    }

    private void CarveFrontOrder()
    {
        // This fetches a pumpkin, puts it on the carving table and cuts the pattern of Icons[0],
        // the first order shown.
        Do("enter Pumpkins", "interact", "exit Pumpkins", "enter CarvingTable", "interact");
        Cut(Icons[0].TooltipText);
    }

    private void MakeLantern()
    {
        CarveFrontOrder();
        // This adds a candle to the carved pumpkin, leaving the lantern on the table and the hands
        // empty.
        Do("exit CarvingTable", "enter Candles", "interact", "exit Candles", "enter CarvingTable", "interact");
    }

    // The engine's source generators reject an exported static member, so the scripts would not build.
    [Fact]
    public void NoExportedMemberIsStatic()
    {
        // Every type in the scripts' assembly is scanned, so a new script is covered without
        // changing this test.
        var statics = typeof(Orders).Assembly.GetTypes()
            .SelectMany(type => type.GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic));
        Assert.DoesNotContain(statics, field => field.IsDefined(typeof(ExportAttribute)));
    }

    [Fact]
    public void TheGameOpensPausedOnTheStartScreenUntilInteract()
    {
        // After one second of frames the game must still be paused, so only the interact ends the
        // start screen.
        Do("wait 1");
        Assert.True(game.Tree.Paused);
        Assert.True(game.Get<PanelContainer>("UI/StartScreen").Visible);
        Assert.Empty(Icons);
        Do("interact");
        Assert.False(game.Tree.Paused);
        Assert.False(game.Get<PanelContainer>("UI/StartScreen").Visible);
    }

    [Fact]
    public void OrdersShowTheirLanternAndPatternAndComeFasterDownToFourAndAHalfSeconds()
    {
        Do("interact");
        TextureRect first = Assert.Single(Icons);
        int variant = Orders.NextOrder();
        Assert.Equal($"res://Textures/Pumpkins/lantern-{variant}.png", first.Texture.ResourcePath);
        Assert.Equal(tooltips[variant], first.TooltipText);
        Do("wait 4");
        Assert.InRange(game.Get<TextureProgressBar>("UI/ProgressBar").Value, 45, 55);
        // By 8.1 seconds the first 8 second timeout has passed, so a second order shows and the
        // wait is expected to have dropped to 7.9.
        Do("wait 4.1");
        Assert.Equal(2, Icons.Length);
        var timer = game.Get<Timer>("Orders/OrderTimer");
        Assert.Equal(7.9, timer.WaitTime, 3);
        Assert.Equal(0, Orders.timerScoreBonus);

        // These 80 more orders must push the wait down to its floor of 4.5 seconds and the timer
        // bonus up to 3.
        for (int order = 0; order < 80; order++)
            game.Get<Orders>("Orders").GenerateNewOrder();
        Assert.Equal(4.5, timer.WaitTime, 3);
        Assert.Equal(3, Orders.timerScoreBonus);
    }

    [Fact]
    public void OrderVariantsAreWeighted25To35To35To5()
    {
        var orders = game.Get<Orders>("Orders");
        var counts = new int[4];
        // With 20000 draws, each share must fall within 0.02 of its weight, for example variant 3
        // between 0.03 and 0.07.
        for (int draw = 0; draw < 20000; draw++)
            counts[orders.GenVariant()]++;
        double[] weights = { 0.25, 0.35, 0.35, 0.05 };
        for (int variant = 0; variant < 4; variant++)
            Assert.InRange(counts[variant] / 20000.0, weights[variant] - 0.02, weights[variant] + 0.02);
    }

    [Fact]
    public void TheNinthPendingOrderEndsTheGameForGood()
    {
        Do("interact");
        MakeLantern();
        // After one lantern is sold, the 80 second wait lets orders pile up until the ninth one
        // ends the game.
        Do("interact", "exit CarvingTable", "enter SellingTable", "interact", "wait 80");
        Assert.Equal(9, Icons.Length);
        Assert.True(game.Tree.Paused);
        Assert.True(game.Get<Label>("UI/GameOver").Visible);
        Assert.Equal("Longest Combo: 1", game.Get<Label>("UI/Combo").Text);
        Assert.Equal("Total Pumpkins Sold: 1", game.Get<Label>("UI/Pumpkins").Text);
        Assert.Equal("res://Audio/gameover.mp3", SoundPlayed);
        // Interact does not leave the game over screen: the tree is still paused after another
        // second.
        Do("interact", "wait 1");
        Assert.True(game.Tree.Paused);
    }

    [Fact]
    public void HeldMovesPushThePlayerWalkingAndFacingTheWay()
    {
        // AppliedForce only keeps the current frame's force, so after 12 frames of holding this
        // reads the last frame's push.
        Do("interact", "hold move_right 0.2");
        Assert.Equal(new Vector2(2200, 0), Force);
        Assert.Equal("walk", PlayerSprite.Animation);
        Assert.True(PlayerSprite.FlipH);
        Do("hold move_left 0.2");
        Assert.Equal(new Vector2(-2200, 0), Force);
        Assert.False(PlayerSprite.FlipH);
        // Pressing move_up straight on Input keeps it held during the hold of move_left, so the
        // push is diagonal: 2200 scaled by 1/√2 gives about -1555.6 on each axis.
        Input.ActionPress("move_up");
        Do("hold move_left 0.1");
        Input.ActionRelease("move_up");
        Assert.Equal(-2200 / MathF.Sqrt(2), Force.X, 1);
        Assert.Equal(-2200 / MathF.Sqrt(2), Force.Y, 1);
        // With nothing held, the next frames apply no force and the sprite goes back to idle.
        Do("wait 0.1");
        Assert.Equal(Vector2.Zero, Force);
        Assert.Equal("idle", PlayerSprite.Animation);
    }

    [Fact]
    public void SuppliesArePickedUpOrPutBackAndAnotherHeldItemIsRefused()
    {
        Do("interact", "enter Pumpkins", "interact");
        Assert.Equal("res://Textures/Pumpkins/pumpkin.png", Carried);
        Do("interact");
        Assert.Null(Carried);
        // While the player carries a pumpkin, the candles are refused with the wrong sound and the
        // pumpkin stays in hand.
        Do("interact", "exit Pumpkins", "enter Candles", "interact");
        Assert.Equal("res://Textures/Pumpkins/pumpkin.png", Carried);
        Assert.Equal("res://Audio/wrong.mp3", SoundPlayed);
        // With no area in reach, interact changes nothing.
        Do("exit Candles", "interact");
        Assert.Equal("res://Textures/Pumpkins/pumpkin.png", Carried);
    }

    [Fact]
    public void CuttingThePatternInOrderCarvesThePumpkinAndRaisesTheCombo()
    {
        Do("interact", "enter Pumpkins", "interact", "exit Pumpkins", "enter CarvingTable", "interact");
        Assert.Null(Carried);
        Assert.Equal("res://Textures/Pumpkins/pumpkin.png", OnCarvingTable);
        string tooltip = Icons[0].TooltipText;
        // Holding the first arrow's move for 30 frames counts as a single cut, because it is just
        // pressed only in its first frame, and while carving it must not push the player.
        Do("hold " + cuts[UI.arrowMap.First(pair => pair.Value == tooltip[..2]).Key] + " 0.5");
        Assert.Equal(Vector2.Zero, Force);
        Assert.Equal("res://Audio/cut.mp3", SoundPlayed);
        Cut(tooltip[2..]);
        Assert.Equal($"res://Textures/Pumpkins/carved-{Orders.NextOrder()}.png", OnCarvingTable);
        // Labels one character long are the arrows shown for each cut, and they must appear in the
        // pattern's order.
        Assert.Equal(tooltip.Split(' ', StringSplitOptions.RemoveEmptyEntries),
            Floating.Select(label => label.Text.Trim()).Where(text => text.Length == 1));
        Assert.Equal(1, Table.combo);
    }

    [Fact]
    public void OneWrongCutLosesThePumpkinAndTheCombo()
    {
        // The combo starts at 2 so the test can see a wrong cut reset it to 0.
        Table.combo = 2;
        Do("interact", "enter Pumpkins", "interact", "exit Pumpkins", "enter CarvingTable", "interact");
        string tooltip = Icons[0].TooltipText;
        Cut(tooltip[..2]);
        // The tapped move only has to differ from the pattern's second arrow to count as a wrong
        // cut.
        Do(tooltip[2] == '↓' ? "move_up" : "move_down");
        Assert.Null(OnCarvingTable);
        Assert.Equal(0, Table.combo);
        Assert.Equal("res://Audio/wrong.mp3", SoundPlayed);
        // Once the pumpkin is lost, moves push the player again.
        Do("hold move_right 0.1");
        Assert.Equal(new Vector2(2200, 0), Force);
    }

    [Fact]
    public void ACandleOnTheCarvedPumpkinMakesALanternTakenWithEmptyHands()
    {
        Do("interact");
        MakeLantern();
        int variant = Orders.NextOrder();
        Assert.Null(Carried);
        Assert.Equal($"res://Textures/Pumpkins/lantern-{variant}.png", OnCarvingTable);
        Do("interact");
        Assert.Equal($"res://Textures/Pumpkins/lantern-{variant}.png", Carried);
        Assert.Null(OnCarvingTable);
    }

    [Fact]
    public void ALanternOfTheFrontOrderSellsForTenPlusTheTimerBonusTimesTheCombo()
    {
        Do("interact");
        for (int round = 1; round <= 2; round++)
        {
            MakeLantern();
            Do("interact", "exit CarvingTable", "enter SellingTable");
            // The bonus is set to 2 just before each sale, so the first sale gives (10 + 2) × 1 =
            // 12 and the second gives 12 × 2 = 24, which makes a score of 36.
            Orders.timerScoreBonus = 2;
            Do("interact", "exit SellingTable");
            Assert.Null(Carried);
            Assert.Equal("+" + 12 * round, Floating.Last().Text);
        }
        Assert.Equal("Score: 36", Score);
        Assert.Equal("res://Audio/sold.mp3", SoundPlayed);
        Assert.Single(Icons);
        Assert.Equal(2, Table.bestCombo);
        Assert.Equal(2, Table.pumpkinsSold);
        Assert.NotEqual(new Vector2(1, 1), game.Get<AnimatedSprite2D>("UI/numget").Scale);
    }

    [Fact]
    public void AnotherVariantIsKeptAndEmptyHandsAreRefusedAtTheSellingTable()
    {
        Do("interact", "enter SellingTable", "interact");
        Assert.Equal("res://Audio/wrong.mp3", SoundPlayed);
        // The variant after the front order, wrapping around, for example 3 gives 0, is put
        // straight into the player's hand.
        int other = (Orders.NextOrder() + 1) % 4;
        Player.player.curItem = new Item("lantern") { carvingVariant = other };
        Do("interact");
        Assert.Equal($"res://Textures/Pumpkins/lantern-{other}.png", Carried);
        Assert.Equal("Score: 0", Score);
        Assert.Single(Icons);
    }

    [Fact]
    public void MuteTogglesTheMusicBetweenZeroAndMinusEightyDecibels()
    {
        Do("interact", "mute");
        Assert.Equal(-80, game.Get<AudioStreamPlayer>("Music").VolumeDb);
        Do("mute");
        Assert.Equal(0, game.Get<AudioStreamPlayer>("Music").VolumeDb);
    }

    [Fact]
    public void FloatingTextDriftsUpLeftAndGoesAfterOneAndAHalfSeconds()
    {
        // The two second wait lets the first order show before the pumpkin goes on the table, and
        // this interact gives the single "Start carving!" label.
        Do("interact", "enter Pumpkins", "interact", "exit Pumpkins", "enter CarvingTable", "wait 2", "interact");
        FloatingText text = Assert.Single(Floating);
        Assert.Equal("Start carving!", text.Text);
        Do("wait 1");
        Assert.True(text.Position.X < -40 && text.Position.Y < -40);
        // After 1.55 seconds in all the label is gone, so its 1.5 second life must end in the last
        // frame.
        Do("wait 0.55");
        Assert.Empty(Floating);
    }
}
