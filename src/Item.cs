/*
 * Holds an item's kind and, for carved pumpkins and lanterns, the order number used to pick its
 * sprite. GetTexture maps the kind to a texture path and loads it, returning null for any kind it
 * does not list.
 */
using Godot;

public class Item
{

    public string kind;
    public int carvingVariant;

    public Item(string kind)
    {
        this.kind = kind;
    }

    public Texture2D GetTexture()
    {
        Texture2D texture = null;
        switch (kind)
        {
            case "pumpkin":
                texture = GD.Load<Texture2D>("res://Textures/Pumpkins/pumpkin.png");
                break;
            case "carved":
                texture = GD.Load<Texture2D>(UI.carvedVarietySprites[this.carvingVariant]);
                break;
            case "candle":
                texture = GD.Load<Texture2D>("res://Textures/candle.png");
                break;
            case "lantern":
                texture = GD.Load<Texture2D>(UI.lanternVarietySprites[this.carvingVariant]);
                break;
        }
        return texture;
    }
}
