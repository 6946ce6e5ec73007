/*
 * Defines the exceptions raised while loading the DOM: a detail-free one for an invalid child, and
 * a load exception that records the phase and where in the tree the failure happened.
 */
using System;

namespace Elmerio.TD.Compiler.DOM
{
    public class SALDOMInvalidChildException : Exception
    {
        public SALDOMInvalidChildException()
        {
        }
    }

    public class SALDOMLoadException : Exception
    {
        public string Location = "";
        public string Phase = "";

        public SALDOMLoadException(ISALDOM source, string newPhase, string message)
            : base(message)
        {
            // Location is the source name alone at the top level; otherwise it is the parent and
            // child names joined by "->", such as "frmMain->pbOk". Only one parent level is
            // included.
            if (source.Parent == null)
            {
                Location = source.Name;
            }
            else
            {
                Location = source.Parent.Name + "->" + source.Name;
            }
            Phase = newPhase;
        }
    }
}
