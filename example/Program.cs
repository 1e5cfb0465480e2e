// The game's start: does the engine's part and reads one command a line from standard input.
using System;
var host = new Host();
Console.WriteLine(host.Screen());
while (Console.ReadLine() is string line)
{
    host.Command(line);
    Console.WriteLine(host.Screen());
}
