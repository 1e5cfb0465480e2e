/*
 * Checks a carving attempt step by step: StartCarve copies the chosen order's pattern into a
 * static queue, and each MakeCut must match the head of that queue. A full match leaves a carved
 * item for that order on the table and raises the combo, while any miss clears the table and
 * zeroes the combo.
 */
using Godot;
using System;
using System.Collections.Generic;
using System.Linq;

public partial class CarveUI : CanvasLayer
{
	private static int curOrder;
	private static List<int> curOrderSeq;
	private static List<string> arrowDirectionTextures = new List<string>{
		"res://Textures/Arrows/0.png",
		"res://Textures/Arrows/1.png",
		"res://Textures/Arrows/2.png",
		"res://Textures/Arrows/3.png"
	};

	public override void _Ready()
	{
	}

	public static void StartCarve(int order)
	{
		GD.Print("carve starting");
		FloatingText.FloatText("Start carving!");
		Player.player.currentlyCarving = true;
		curOrder = order;
		// Copied so that removing steps during the cut leaves the shared pattern in
		// Orders.orderPatterns intact.
		curOrderSeq = new List<int>(Orders.orderPatterns[order]);
	}

	public static void MakeCut(int choice)
	{
		if (curOrderSeq == null)
		{
			EndCarve(false);
			return;
		}

		FloatingText.FloatText(UI.arrowMap[choice]);

		GD.Print(curOrderSeq.Count);

		if (choice == curOrderSeq[0])
		{
			Sound.PlaySound("cut");
			curOrderSeq.RemoveAt(0);
			if (curOrderSeq.Count == 0)
				EndCarve(true);
		}
		else
		{
			Sound.PlaySound("wrong");
			EndCarve(false);
		}
		GD.Print(UI.arrowMap[choice]);

	}

	private static void EndCarve(bool successful)
	{
		Player.player.currentlyCarving = false;
		GD.Print("carve ended");
		if (successful)
		{
			Item carvedPump = new Item("carved");
			// Stored so that Item.GetTexture can pick the carved sprite that matches this order.
			carvedPump.carvingVariant = curOrder;
			Table.carvingTable.CurItem = carvedPump;
			Table.combo++;
		}
		else
		{
			Table.carvingTable.CurItem = null;
			Table.combo = 0;
		}
	}
}
