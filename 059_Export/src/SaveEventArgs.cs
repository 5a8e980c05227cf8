/*
 * Reports whether a writer's Save succeeded; it is raised through SaveFinished.
 */
using System;

public class SaveEventArgs : EventArgs
{
	public bool Successful { get; private set; }

	public SaveEventArgs(bool successful)
	{
		Successful = successful;
	}
}
