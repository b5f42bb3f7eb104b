using System.Collections.Generic;
using System.Linq;

namespace PWordPrompt
{
    public class PWord
    {
        // label is what user sees, and we use this to find the post word
        // index is auto-assigned to simply count the number of PWords in the post word list
        // defaultValue is the default value for input type
        // inputType can be a:
        //      Simple text box
        //      Number only text box
        //      Drop down from list of options (from post)
        //      Drop down from list of strings provided by user
        //      Checkbox 
        // tooltip is a fun little nicety to help guide the user
        public string label { get; set; }
        public int index { get; set; }
        public string value { get; set; }
        public string defaultValue { get; set; }
        public string inputType { get; set; }
        public List<string> inputParams { get; set; }
        public string tooltip { get; set; }
        /// <summary>
        /// Typed as the base Control so any input kind fits, which means callers must cast it
        /// before reading type-specific state.
        /// </summary>
        public System.Windows.Forms.Control control { get; set; }
        public System.Windows.Forms.Label isOverrideLabel { get; set; }
        public bool isOverride { get; set; }
        public bool hasChanged { get; set; }
        public bool reset { get; set; }
        public int prevIndex { get; set; }

        /// <summary>
        /// Only the config-derived fields are set here; value, control, isOverrideLabel and
        /// isOverride keep their defaults (null or false) until something else assigns them.
        /// </summary>
        public PWord(string _label, int _index, string _defaultValue, string _inputType, List<string> _inputParams, string _tooltip)
        {
            label = _label;
            index = _index;
            defaultValue = _defaultValue;
            inputType = _inputType;
            inputParams = _inputParams;
            tooltip = _tooltip;
            hasChanged = false;
            reset = false;
            prevIndex = 0;
        }
    }
}
