/*
 * Carries one Event to event handlers as EventArgs; only the constructor sets it, so it stays
 * fixed.
 */
using QuataRo.Tariscope.WebAdministration.Server.Streamer;
using System;

namespace QuataRo.Tariscope.WebAdministration.Server.Events
{
    public class PostEnvetArgsHandler: EventArgs
    {
        public Event Event { get; private set; }

        public PostEnvetArgsHandler(Event Event)
        {
            this.Event = Event;
        }
    }
}
