/*
 * Describes how one SAL property is compiled: its PropertyType, its base value kind, whether it
 * autogenerates, its TD name and the list of per-control targets. Populate fills all of these from
 * a salproperty XML element. It reads the attributes first and then walks the children. A
 * default_target child builds a fallback target for any window. An applies_to child adds one
 * target per listed control, using that control's own target or the fallback. An
 * applies_to_allcontrols child adds the fallback alone. Exactly one of applies_to or
 * applies_to_allcontrols must be present, or Populate throws.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Contains all the information it takes to process a SAL 
    /// Property for a given UI System
    /// </summary>
    public class PropertyLookupInfo
    {

        private PropertyType mPropType;
        private BasePropType mBasePropType; //Int, enum, string etc.

        private bool mAutoGen; //Does this property have an IL5 equivalent that is automatically compiled

        private string mTdPropertyName;

        /// <summary>
        /// Filled only by Populate and PopulateAppliesToList, one entry per target; starts empty.
        /// </summary>
        private List<PropertyTargetInfo> mControlTargets;

        #region Constructors
        public PropertyLookupInfo()
        {
            mControlTargets = new List<PropertyTargetInfo>();
        }

        #endregion

        #region Properties
        
        public bool AutoGen
        {
            get
            {
                return mAutoGen;
            }
            set
            {
                mAutoGen = value;
            }
        }

        public BasePropType BasePropType
        {
            get
            {
                return mBasePropType;
            }
            set
            {
                mBasePropType = value;
            }
        }

        /// <summary>
        /// Returns the same list instance the object holds, so changes made by callers show up
        /// here.
        /// </summary>
        public List<PropertyTargetInfo> ControlTargets
        {
            get
            {
                return mControlTargets;
            }
        }

     
        public PropertyType PropType
        {
            get
            {
                return mPropType;
            }
            set
            {
                mPropType = value;
            }
        }
       
        public string TDPropertyName
        {
            get
            {
                return mTdPropertyName;
            }
            set
            {
                mTdPropertyName = value;
            }
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// Requires "enum" and "type" attributes; reading Value on a missing one throws. The "enum"
        /// text must name a PropertyType member, or Enum.Parse throws.
        /// </summary>
        internal void Populate(XmlNode salPropNode)
        {
            PropertyTargetInfo tgtInfo = null;
            string sValue;
            bool appliesToExists = false;
            bool appliesToControlsExists = false;

            sValue = salPropNode.Attributes["enum"].Value;
            mPropType = (PropertyType)Enum.Parse(typeof(PropertyType), sValue.ToString());
            
            sValue = salPropNode.Attributes["type"].Value;           

            // Matched in lower case, so "Number" and "NUMBER" both give NumberProp; any other text
            // throws below.
            switch (sValue.ToLower())
            {
                case "number":
                    mBasePropType = BasePropType.NumberProp;
                    break;
                case "boolean":
                    mBasePropType = BasePropType.BooleanProp;
                    break;
                case "string":
                    mBasePropType = BasePropType.StringProp;
                    break;
                case "size":
                    mBasePropType = BasePropType.SizeProp;
                    break;
                case "color":
                    mBasePropType = BasePropType.ColorProp;
                    break;
                case "font":
                    mBasePropType = BasePropType.FontProp;
                    break;
                case "list":
                    mBasePropType = BasePropType.ListProp;
                    break;
                case "image":
                   mBasePropType = BasePropType.ImageProp;
                    break;
                case "brush":
                   mBasePropType = BasePropType.Brush;
                   break;
                default:
                    throw new Exception("Invalid type attribute specified for salproperty");
            }
            // Optional; when absent, mTdPropertyName keeps its earlier value (null on a new
            // object).
            if (salPropNode.Attributes["name"] != null)
                mTdPropertyName = salPropNode.Attributes["name"].Value;

            // Only the exact text "false" turns autogen off; "False", "0" or a missing attribute
            // all give true. This is set before the child loop because every target built below
            // receives mAutoGen.
            if (salPropNode.Attributes["autogen"] != null)
            {
                if (salPropNode.Attributes["autogen"].Value == "false")
                    mAutoGen = false;
                else
                    mAutoGen = true;
            }
            else mAutoGen = true;

            //Move down a level to the child nodes
            foreach (XmlNode childNode in salPropNode.ChildNodes)
            {
                // Child names are lower-cased, so "Applies_To" and "applies_to" both match.
                switch (childNode.Name.ToLower())
                {
                    //These are the control specific elements
                    case "default_target":
                        // The fallback target stands for any window. It must come before
                        // applies_to to serve as the fallback there, because PopulateAppliesToList
                        // receives whatever tgtInfo holds at that moment. A later default_target
                        // replaces an earlier one.
                        tgtInfo = new PropertyTargetInfo();
                        tgtInfo.CompileTarget =  CompileTarget.Window;
                        tgtInfo.Populate(childNode, Datatype.AnyWindow, mAutoGen);
                        break;
                    case "applies_to":
                        appliesToExists = true;
                        PopulateAppliesToList(childNode, tgtInfo);
                        break;
                    case "applies_to_allcontrols":
                        appliesToControlsExists = true;
                        break;

                    default:
                        throw new Exception("Invalid child node <" + childNode.Name + "> of salproperty " + salPropNode.Name);
                }//end switch
            }//end for each child node

            // These two checks make applies_to and applies_to_allcontrols mutually exclusive and
            // require one of them.
            if (appliesToExists)
            {
                if (appliesToControlsExists)
                    throw new Exception("A salproperty node can not contain both 'Applies_To' and 'Applies_To_AllControls' nodes");
            }
            if ((appliesToExists == false) && (appliesToControlsExists == false))
                throw new Exception("A salproperty node must contain either an 'applies_to' or 'Applies_To_AllControls' node");
 
            // With applies_to_allcontrols, the single fallback target is the whole list. Without a
            // default_target, the list stays empty.
            if ((appliesToControlsExists) && (tgtInfo != null))
            {
               mControlTargets.Add(tgtInfo);
            }
        }


        /// <summary>
        /// Appends one PropertyTargetInfo to mControlTargets for each control child of an
        /// applies_to element. The element name "control" is matched case-sensitively here, unlike
        /// the lower-cased names in Populate.
        /// </summary>
        private void PopulateAppliesToList(XmlNode appliesToNode, PropertyTargetInfo defaultWinformTarget)
        {
            Datatype ctlType;
            PropertyTargetInfo targetInfo = null;
            XmlAttribute hcAttr = null;

            //Move down a level to the child nodes
            foreach (XmlNode appliesToChild in appliesToNode.ChildNodes)
            {
                targetInfo = null;
                // XML comments inside applies_to are ignored rather than rejected.
                if (appliesToChild is XmlComment)
                {
                    continue;
                }
                switch (appliesToChild.Name)
                {
                    case "control":
                        // Every control needs an "enum" attribute. A parse failure is rethrown
                        // with the original exception as InnerException.
                        if (!(appliesToChild.Attributes["enum"] == null))
                        {
                            try
                            {
                                ctlType = Datatype.Parse(appliesToChild.Attributes["enum"].Value);
                            }
                            catch (Exception e)
                            {
                                throw new Exception("Invalid 'enum' value specified for control node", e);
                            }
                        }
                        else
                        {
                            throw new Exception("Missing 'enum' attribute for control node");
                        }
                        hcAttr = appliesToChild.Attributes["hardcode"];

                        targetInfo = null;

                        //Get the target node valid for this node
                        foreach (XmlNode targetNode in appliesToChild)
                        {
                            switch (targetNode.Name.ToLower())
                            {
                                case "target":
                                    targetInfo = new PropertyTargetInfo();
                                    targetInfo.CompileTarget = CompileTarget.Window;
                                    targetInfo.Populate(targetNode, ctlType, mAutoGen);
                                    break;
                                default:
                                    throw new Exception("Invalid node <" + targetNode.Name + "> found in Applies_To node");
                            }//switch targetNode.Name
                        }//foreach target node

                        //If there is no targetInfo defined in the applies to node, use the default
                        //target node as defined by the salproperty
                        if (targetInfo == null)
                        {
                            if (defaultWinformTarget != null)
                            {
                                targetInfo = defaultWinformTarget.Clone();
                                targetInfo.ControlTarget = ctlType;
                            }
                            else
                            {
                                targetInfo = new PropertyTargetInfo();
                                targetInfo.CompileTarget = CompileTarget.Window;
                                targetInfo.ControlTarget = ctlType;
                            }

                        }

                        // HardCode is true only for the exact text "true"; a missing attribute or
                        // "True" gives false.
                        targetInfo.HardCode = (hcAttr != null && hcAttr.Value == "true");
                        mControlTargets.Add(targetInfo);
                        break;//End target node
                    default:
                        throw new Exception("Invalid child node <" + appliesToChild .Name + "> found");
                }//end switch
            }
        }

        #endregion
    }
}
