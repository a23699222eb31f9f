/*
 * Event data carrying the application file name given to the constructor, exposed read-only.
 */
using System;

namespace PELTENOR.DocComposer.UI
{
    public class RequestOpenApplicationEventArgs : EventArgs
    {
        public string ApplicationFileName { get; }

        public RequestOpenApplicationEventArgs(string applicationFileName)
        {
            ApplicationFileName = applicationFileName;
        }
    }

}
