/*
 * A player-controlled rigid body that reads input every physics tick, pushes itself with a force
 * and switches between walk and idle animations. Overlap signals from its child Area2D record
 * which station it stands in. The interact action then uses that area's node name to pick up or
 * put back pumpkins and candles, or to hand the carried item to the carving or selling table.
 * While carving, movement is off and the four move actions send cut directions to CarveUI instead.
 */
using Godot;

public partial class Player : RigidBody2D
{
    /// <summary>
    /// Set in _Ready, so it refers to whichever Player became ready last.
    /// </summary>
    public static Player player;
    public bool canMove = true;

    [Export] private AnimatedSprite2D animatedSprite;

    

    private bool inNPCBounds = false;
    private bool inArea = false;
    private Area2D curArea;
    private Area2D playerArea;

    /// <summary>
    /// Derived from curItem on every read, and each read also prints. The setter ignores the
    /// assigned value.
    /// </summary>
    public bool carryingItem {
        get {
            GD.Print("carrying: " + (curItem != null));
            return curItem != null;
        }
        set {

        }
    }
    private Item _curItem;
    /// <summary>
    /// Every assignment, including null, redraws the carried-item sprite through RefreshPonyItem.
    /// That sprite is fetched in _Ready, so this must not be assigned before then.
    /// </summary>
    public Item curItem {
        get {
            return _curItem;
        } set {
            _curItem = value;
            if (value != null)
                GD.Print(value.kind);
            
            RefreshPonyItem();
        }
    }

    private Vector2 direction = new Vector2(0, 0);
    private float speed = 2200f;
    private RandomNumberGenerator rng = new RandomNumberGenerator();

    private Sprite2D carriedItemSprite;

    [Export] private Table carvingTable;
    [Export] private Table sellingTable;

    private bool _currentlyCarving = false;
    /// <summary>
    /// Setting this also sets canMove to the opposite value, so starting a carve freezes the body
    /// and ending it re-enables movement, whatever canMove held before.
    /// </summary>
    public bool currentlyCarving {
        get {
            return _currentlyCarving;
        }
        set {
            _currentlyCarving = value;
            canMove = !value;
        }
    }

    public int score = 0;

	public override void _Ready()
	{
        Player.player = this;
        playerArea = GetNode<Area2D>("Area2D");
        GD.Print("player ready");
		playerArea.AreaEntered += OnArea2DEntered;
		playerArea.AreaExited += OnArea2DExited;
        carriedItemSprite = GetNode<Sprite2D>("Sprite2D");
	}

    public override void _Process(double delta) {
        // Once a non-walk animation has stopped, each frame has about a 1% chance of restarting
        // idle, which leaves random pauses between idle loops.
        if (animatedSprite.Animation != "walk" && !animatedSprite.IsPlaying()) {
            if(rng.Randf() <= 0.01f) {
                animatedSprite.Play("idle");
            }
        }
    }

	public override void _PhysicsProcess(double delta)
	{
        HandleInputs();

        bool moved = false;
        // Normalizing keeps diagonal force equal to straight force: (1, -1) becomes about (0.707,
        // -0.707), so either way the force has magnitude 2200.
        Vector2 adjustedMovement = direction.Normalized();
        if(canMove) {
            if(adjustedMovement != Vector2.Zero) {
                moved = true;
            }
            ApplyForce(adjustedMovement * speed);
        }

        HandleAnimation(moved);

        // HandleInputs adds to direction, so it must be cleared after HandleAnimation reads it.
        // Otherwise held keys would build up across ticks.
        direction = new Vector2(0, 0);
    }

    private void Test() {

    }

    private void HandleInputs() {
        if(currentlyCarving) {
            // Just-pressed checks and the else-if chain give at most one cut per tick: up 0, right
            // 1, down 2, left 3.
            if(Input.IsActionJustPressed("move_up")) {
                CarveUI.MakeCut(0);
            } else if(Input.IsActionJustPressed("move_right")) {
                CarveUI.MakeCut(1);
            } else if(Input.IsActionJustPressed("move_down")) {
                CarveUI.MakeCut(2);
            } else if(Input.IsActionJustPressed("move_left")) {
                CarveUI.MakeCut(3);
            }
        } else {
            if(Input.IsActionJustPressed("TEST")) {
                Test();
            }
            if(Input.IsActionJustPressed("ui_escape")) {
            }
            if(Input.IsActionJustPressed("interact")) {
                // curArea is null unless inArea is set, and Interact reads its name.
                if(inArea) {
                    Interact();
                }
            }
            if(Input.IsActionJustPressed("mute")) {
                // Toggles between 0 and -80 dB: 0 becomes -80 and -80 becomes 0. Any other volume
                // x becomes -80 - x.
                GetNode<AudioStreamPlayer>("/root/Node2D/Music").VolumeDb = -80f - GetNode<AudioStreamPlayer>("/root/Node2D/Music").VolumeDb;
            }
            // Opposite keys cancel, so holding left and right gives X = 0 and no horizontal push.
            if(Input.IsActionPressed("move_left")) {
                direction.X += -1;
            }
            if(Input.IsActionPressed("move_right")) {
                direction.X += 1;
            }
            if(Input.IsActionPressed("move_up")) {
                direction.Y += -1;
            }
            if(Input.IsActionPressed("move_down")) {
                direction.Y += 1;
            }
        }
    }

    /// <summary>
    /// The most recently entered area always replaces the tracked one.
    /// </summary>
    private void OnArea2DEntered(Area2D area) {
        inArea = true;
        curArea = area;
    }

    private void OnArea2DExited(Area2D area) {
        // Leaving an area other than the tracked one is ignored. Leaving the tracked one clears it
        // even if another area still overlaps.
        if (inArea && area == curArea) {
            inArea = false;
            curArea = null;
        }
    }

    private void Interact() {
        // Areas whose names match no case do nothing here.
        switch (curArea.Name) {
            case "CarvingTable":
                if(carryingItem) {
                    carvingTable.PutItem(curItem);
                }
                
                // if currently in progress of carving, swap item in
                else if(carvingTable.occupied && carvingTable.CurItem.kind == "lantern") {
                    // Takes back a lantern still on the carving table and empties the table's
                    // slot.
                    curItem = carvingTable.CurItem;
                    carvingTable.CurItem = null;
                } else {
                    Sound.PlaySound("wrong");
                }

                break;

            case "SellingTable":
                // Only lanterns can be sold. An empty hand or any other item plays the wrong
                // sound.
                if(carryingItem && curItem.kind == "lantern") {
                    sellingTable.PutItem(curItem);
                } else {
                    Sound.PlaySound("wrong");
                }
                break;

            case "Pumpkins":
                if (carryingItem) {
                    // A pumpkin is discarded only back at the pumpkin pile. Any other carried item
                    // is refused.
                    if (curItem.kind == "pumpkin") {
                        curItem = null;
                    } else {
                        Sound.PlaySound("wrong");
                    }
                } 
                else {
                    curItem = new Item("pumpkin");
                }
                break;

            case "Candles":
                if(carryingItem) {
                    if (curItem.kind == "candle") {
                        curItem = null;
                    } else {
                        Sound.PlaySound("wrong");
                    }
                }  else {
                    curItem = new Item("candle");
                }
                break;
            
        }
        RefreshPonyItem();
    }

    private void HandleAnimation(bool moved) {
        if(moved) {
            // Pure vertical movement (X = 0) keeps the current facing.
            if(direction.X > 0) {
                animatedSprite.FlipH = true;
            } else if(direction.X < 0) {
                animatedSprite.FlipH = false;
            }

            if(animatedSprite.Animation != "walk")
                animatedSprite.Animation = "walk";
        } else {
            if(animatedSprite.Animation != "idle")
                animatedSprite.Animation = "idle";
        }
    }

    private void RefreshPonyItem() {
        if(curItem == null) {
            carriedItemSprite.Texture = null;
        } else {
            carriedItemSprite.Texture = curItem.GetTexture();
        }
        
    }

    private void OnEndDialogue() {
        
    }
}
