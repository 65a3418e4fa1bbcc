/*
 * Holds a named provider configuration for COM callers: a display name, a description and a setup
 * string. Each value is stored unchanged in its own field, with no validation.
 */
using System;
using System.Runtime.InteropServices;
using BrinoRel;

namespace LorbeVik
{
    [Guid("319cdc36-4f56-4448-8c17-ac77958bc45f")]
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass("319cdc36-4f56-4448-8c17-ac77958bc45f", "87f0d71a-a6f1-44ee-a4b7-928f12d3f44e", "31edbb9d-21e6-4eb5-a912-ea927fa2f333")]
    public partial class Settings : ISettings
    {
        public Settings() { }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public string ProviderDescription
        {
            get { return _ProviderDescription; }
            set { _ProviderDescription = value; }
        }

        /// <summary>
        /// Kept as one raw string; nothing here splits it or interprets it.
        /// </summary>
        public string Setupparams
        {
            get { return _Setupparams; }
            set { _Setupparams = value; }
        }
    }
}
