/*
 * Keeps the shared queue of pending orders, each a pattern key drawn with weights. An order is
 * added on each timer timeout and whenever the queue is empty. Each addition shortens the interval
 * until it is no longer above 4.5 seconds and ends the game once more than eight orders wait.
 * NextOrder and RemoveNextOrder read and pop the front, restarting a stopped timer.
 */
using Godot;
using System.Collections.Generic;

public partial class Orders : Node2D
{

	public static List<int> orders = new List<int>();
	public static Dictionary<int, List<int>> orderPatterns = new Dictionary<int, List<int>>{
		{0, new List<int>{2, 1, 2, 0, 2, 3, 2}},
		{1, new List<int>{2, 1, 0, 3, 2}},
		{2, new List<int>{0, 3, 2, 0, 1, 2}},
		{3, new List<int>{3, 2, 0, 3, 2, 1}}
	};

	private int totalOrders = 0;

	private static Timer orderTimer;

	[Export]
	private TextureProgressBar progressBar;

	static public int timerScoreBonus = 0;

	// Called when the node enters the scene tree for the first time.
	public override void _Ready()
	{
		orderTimer = GetNode<Timer>("OrderTimer");
		orderTimer.Timeout += GenerateNewOrder;
	}

	// Called every frame. 'delta' is the elapsed time since the previous frame.
	public override void _Process(double delta)
	{
		if (Orders.orders.Count == 0)
		{
			GenerateNewOrder();
		}

		// The bar fills as the timer runs down: with 2 of 8 seconds left it shows 100 - 25 = 75.
		progressBar.Value = 100 - ((orderTimer.TimeLeft * 100) / orderTimer.WaitTime);
	}

	public void GenerateNewOrder()
	{
		int order = GenVariant();
		Orders.orders.Add(order);
		UI.AddOrder(order);
		totalOrders++;
		if (Orders.orders.Count > 8)
		{
			UI.GameOver();
		}
		if (orderTimer.WaitTime > 4.5)
		{
			orderTimer.WaitTime -= 0.05f;
			// The cast truncates, so a wait time of 5.95 gives a bonus of 7 - 5 = 2.
			timerScoreBonus = 7 - (int)orderTimer.WaitTime;
		}
	}

	public static int NextOrder()
	{
		return Orders.orders[0];
	}

	public static void RemoveNextOrder()
	{
		Orders.orders.RemoveAt(0);
		UI.RemoveOrder();

		if (orderTimer.IsStopped())
		{
			orderTimer.Start();
		}
	}

	public int GenVariant()
	{
		RandomNumberGenerator rand = new RandomNumberGenerator();
		float randNum = rand.Randf();
		int variant = 1;
        // The weights work out to 25% for 0, 35% for 1, 35% for 2 and 5% for 3.
        if (randNum < 0.25f)
        {
            variant = 0;
        }
        else if (randNum < 0.6f)
        {
            variant = 1;
        }
        else if (randNum < 0.95f)
        {
            variant = 2;
        }
        else
        {
            variant = 3;
        }
		return variant;
	}
}
