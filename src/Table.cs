using Godot;
using System;

internal partial class Table : Area2D
{
    public  static Table carvingTable, sellingTable;
    public  static int pumpkinsSold = 0, bestCombo = 0, combo = 0;
    public  bool occupied
    {
        get { return CurItem != null; }
        // The setter discards its value, so occupied always mirrors whether CurItem is set;
        // assigning it has no effect.
        set {}
    }
    public Item CurItem
    {
        get { return curItem; }
        // Every assignment redraws the table sprite, including assigning null to clear it.
        set
        {
            curItem = value;
            RefreshPlacedPumpkin();
        }
    }
    private Item curItem;
    [Export]
    private bool isCarvingTable;
    private Sprite2D placedPumpkin;

    public override void _Ready()
    {
        if(isCarvingTable)
        {
            carvingTable = this;
            // Only the carving table fetches this sprite, so RefreshPlacedPumpkin on the selling
            // table would dereference null.
            placedPumpkin = GetNode<Sprite2D>("Pumpkin");
        }
        else {sellingTable = this;}
    }
    public void PutItem(Item item)
    {
        bool success = false;
        if(isCarvingTable == false)
        { // selling table
            if(item.kind == "lantern")
            {
                // A lantern sells only if its variant matches the front order; otherwise the
                // player keeps holding it.
                if(Orders.NextOrder() == item.carvingVariant)
                {
                    Sell(item.carvingVariant);
                    success = true;
                }
            }
        }
        else
        { // carving table
            // just plop a pumpkin, and enter the carving UI
            if(occupied == false && item.kind == "pumpkin")
            {
                occupied = true;
                CurItem = item;
                CarveUI.StartCarve(Orders.NextOrder());
                success = true;
            }
            // or put a candle on a carved pumpkin, turning it into a lantern
            else if (occupied == true && CurItem.kind == "carved" && item.kind == "candle")
            {
                CurItem.kind = "lantern";
                RefreshPlacedPumpkin();
                success = true;
            }
        }
        // The held item is cleared only on success, so a rejected item stays with the player.
        if(success == true){Player.player.curItem = null;}
    }
    private void RefreshPlacedPumpkin()
    {
        if(CurItem == null)
        {
            placedPumpkin.Texture = null;
        }
        else
        {
            placedPumpkin.Texture = CurItem.GetTexture();
        }
    }
    private void Sell(int variant)
    {
        Sound.PlaySound("sold");
        // --- calculate score bonus
        int bonus = 10 + Orders.timerScoreBonus;
        // --- apply combo bonus
        bonus *= combo;
        // --- add bonus to score
        FloatingText.FloatText("+" + bonus);
        Player.player.score += bonus;
        UI.RefreshScore();
        // --- on sell, remove sold order
        Orders.RemoveNextOrder();
        UI.Numget();
        // --- record combo for end screen
        bestCombo = Math.Max(combo, bestCombo);
        // --- on sell, count pumpkin sold for end screen
        pumpkinsSold += 1;
    }
}
