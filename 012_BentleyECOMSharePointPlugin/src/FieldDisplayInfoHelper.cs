/*
 * Builds the FieldDisplayInfo lists that describe list-view columns for SharePoint content. These
 * cover system columns such as the key, the navigation node and the file references, required
 * columns named by the caller, and columns taken from a view's field instances.
 * AddRequiredProperties matches each required name against the static system-field table first. If
 * there is no match, it falls back to a class-qualified or plain column, and it then appends every
 * system field that was not matched. ProcessViewFields appends one visible, read-only column per
 * view field and replaces any equal entry already present. Both methods append to the caller's
 * ArrayList, so the order in which they are called decides the column order.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Schema;
using Bentley.EC.Presentation;
using Bentley.EC.Presentation.Navigation;
using Bentley.EC.Presentation.View;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.Instance;

namespace Bentley.ECOM.SharePointPlugin
{
    // List view fields to add display handling later

    class FieldDisplayInfoHelper
    {
        /// <summary>
        /// Default columns used by AddRequiredProperties. Each entry uses the same name for its
        /// document, folder and library forms, and none is visible when no view is defined. The
        /// array is copied before use, so it is not changed by removals.
        /// </summary>
        static SystemField [] systemFields =
        {
            new SystemField ("ECSYSTEM_KEY", "ECSYSTEM_KEY",
                "ECSYSTEM_KEY", false),
            new SystemField ("ECPRESENTATION_NAVNODE", "ECPRESENTATION_NAVNODE",
                "ECPRESENTATION_NAVNODE", false),
            new SystemField (SPConstants.PROP_FILE_LEAF_REF, SPConstants.PROP_FILE_LEAF_REF, 
                SPConstants.PROP_FILE_LEAF_REF, false),
            new SystemField (SPConstants.PROP_FILE_REF, SPConstants.PROP_FILE_REF, SPConstants.PROP_FILE_REF, false)
        };
        
        //Is the specified property in the list, based on class and property name
        public static bool ContainsProperty (FieldDisplayInfo fieldInfo, string className, string propertyName)
        {
            // Returns true only on an exact name match. With no per-class table, the field itself
            // is compared and the class must be null or empty. With a table, the class must be a
            // key and the entry stored under it must carry propertyName. For example, a table
            // keyed "Document" matches ("Document", "DocSize") only when that entry's Name is
            // "DocSize".
            Hashtable classToFieldInfo = fieldInfo.FieldDisplayInfoTable;
            if (classToFieldInfo == null)
                return (null == className || className.Length == 0) && propertyName == fieldInfo.Name;
            // Once a table exists, a null class never matches.
            if (className == null || classToFieldInfo.ContainsKey(className) == false)
                return false;
            FieldDisplayInfo fdi = classToFieldInfo[className] as FieldDisplayInfo;
            if (fdi.Name == propertyName)
                return true;
            return false;
        }
        
        public static FieldDisplayInfo CreateRequiredProperty(string className, string fieldName)
        {
            // Builds a visible column, not flagged as a system property, whose accessor is the
            // field name read as an EC expression.
            FieldDisplayInfo fdi = new FieldDisplayInfo ();
            fdi.Name = fieldName;
            fdi.Label = fieldName;
            fdi.Visible = true;
            fdi.CustomAttributes ["IsSystemProperty"] = false;
            fdi.PropertyAccessorSyntax = PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION;
            fdi.PropertyAccessor = fieldName;
            return fdi;
        }

        public static FieldDisplayInfo CreateSystemProperty (
            string docFieldName, 
            string folderFieldName,
            string docLibFieldName, 
            bool visibleIfNoView,
            bool requiredField)
        {
            // Builds a hidden column that the user cannot show or hide. The DocIcon image-moniker
            // check uses folderFieldName, or docFieldName when that is null. The final Name,
            // Label, Type and accessor all come from docFieldName. Type is ECTypedKey for the key
            // column, NavNode for the navigation-node column, and string otherwise.
            FieldDisplayInfo fdi = new FieldDisplayInfo ();

            fdi.Name = folderFieldName != null ? folderFieldName : docFieldName;
            fdi.Label = fdi.Name;
            if (fdi.Name == "ECSYSTEM_KEY")
            {
                fdi.Type = typeof (ECTypedKey);
            }
            else if (fdi.Name == "ECPRESENTATION_NAVNODE")
            {
                fdi.Type = typeof (NavNode);
            }
            else
            {
                fdi.Type = typeof (string);
            }
            if (fdi.Name == "DocIcon")
            {
                fdi.CustomAttributes.Add (PresentationConstants.FIELDATTRIBUTE_IMAGEMONIKER, true);
            }
            fdi.Visible = false;
            fdi.AllowShowHide = false;

            IECInstance docLib = ECPropertyPane.CreateCategory ("Document", "Document", "Document Properties", 400000);
            IECInstance folderList = ECPropertyPane.CreateCategory ("Folder", "Folder", "Folder Properties", 300000);
            IECInstance docLibList = ECPropertyPane.CreateCategory ("DocLib", "DocLib", "Document Library Properties", 200000);

            fdi.Name = docFieldName;
            fdi.Label = docFieldName;
            if (docFieldName == "ECSYSTEM_KEY")
            {
                fdi.Type = typeof (ECTypedKey);
            }
            else if (docFieldName == "ECPRESENTATION_NAVNODE")
            {
                fdi.Type = typeof (NavNode);
            }
            else
            {
                fdi.Type = typeof (string);
            }
            fdi.PropertyAccessorSyntax = PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION;
            fdi.PropertyAccessor = docFieldName;

            // Attaches the Document property category, keyed by the category instance's class
            // name.
            fdi.CustomAttributes.Add (docLib.ClassDefinition.Name, docLib);
            // IsSystemProperty is the inverse of requiredField, so a caller passing true gets a
            // column treated as a regular property. VisibleIfNoView is stored as given.
            fdi.CustomAttributes ["IsSystemProperty"] = !requiredField;
            fdi.CustomAttributes ["VisibleIfNoView"] = visibleIfNoView;
            
            return fdi;
        }

        // mark fields required for list view (like DocSize)
        public static void AddRequiredProperties (ArrayList fieldDisplayInfos, string [] requiredFields)
        {
            // Works on a copy of the static table so that matched entries can be removed without
            // affecting later calls.
            ArrayList ourSystemFields =  new ArrayList (systemFields);

            Hashtable hashProperties = new Hashtable();

            if (requiredFields != null)
            {
                foreach (string requiredField in requiredFields)
                {
                    // Splits at the first dot. "Document.DocSize" gives class "Document" and
                    // property "DocSize". "DocSize" alone gives a null class. "a.b.c" gives class
                    // "a" and property "b.c".
                    int index = requiredField.IndexOf (".");
                    string className  = null;
                    string propertyName = null;
                    if (index >= 0)
                    {
                        className = requiredField.Substring (0, index);
                        propertyName = requiredField.Substring (index + 1, requiredField.Length - index - 1);
                    }
                    else
                        propertyName = requiredField;

                    bool found = false;
                    // if an ECProperty, just add it
                    foreach (SystemField systemField in ourSystemFields)
                    {
                        // Matches against any of the three name forms. A matched entry is removed,
                        // so a name repeated in requiredFields matches only once, and its repeats
                        // take the unmatched path below. The break right after the removal ends
                        // the enumeration before the changed list is read again.
                        if (propertyName == systemField.DocumentPropName ||
                            propertyName == systemField.FolderPropName ||
                            propertyName == systemField.DocLibPropName)
                        {
                            // Passing requiredField false keeps a matched system field flagged as
                            // a system property.
                            fieldDisplayInfos.Add (CreateSystemProperty (
                                systemField.DocumentPropName, systemField.FolderPropName,
                                systemField.DocLibPropName, systemField.VisibleIfNoView, false));
                            ourSystemFields.Remove (systemField);
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        // A class-qualified name becomes a visible required column. A bare name
                        // becomes a hidden system-style column with requiredField true, so
                        // IsSystemProperty is stored as false and VisibleIfNoView as false.
                        if (className != null)
                            fieldDisplayInfos.Add (CreateRequiredProperty (className, propertyName));
                        else // assume system property, tack on prefix and make visible if no view was defined
                            fieldDisplayInfos.Add (
                                CreateSystemProperty (propertyName, propertyName, propertyName, false, true));
                    }
                }
            }

            // add any "extras"
            foreach (SystemField systemField in ourSystemFields)
            {
                // by default not visible if view is defined
                fieldDisplayInfos.Add (CreateSystemProperty (systemField.DocumentPropName, systemField.FolderPropName,
                    systemField.DocLibPropName, systemField.VisibleIfNoView, false));
            }
        }

        // process the view fields
        public static void ProcessViewFields (RepositoryConnection connection, IEnumerable viewFields,
            ArrayList fieldDisplayInfos)
        {
            // A null view leaves the list unchanged.
            if (viewFields == null)
                return;

            // Tracks whether a visible column has received width -1 yet. Only the first visible
            // column gets it, so a hidden DocIcon field never takes it.
            bool firstColumn = false;

            foreach (IECInstance viewFieldInstance in viewFields)
            {
                FieldDisplayInfo fdi = new FieldDisplayInfo ();
                // Each view field supplies its internal name and display label. Columns start
                // visible, read-only and typed as string, and they are read through an EC
                // expression on the name.
                fdi.Name = viewFieldInstance [SPConstants.PROP_NAME].StringValue;
                fdi.Label = viewFieldInstance [SPConstants.PROP_DISPLAY_NAME].StringValue;
                fdi.Visible = true;
                fdi.ReadOnly = true;
                Type type = typeof (string);
                fdi.Type = type;
                fdi.PropertyAccessorSyntax = PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION;
                fdi.PropertyAccessor = fdi.Name;

                // DocIcon stays as a hidden image-moniker column, while SelectedFlag and
                // RequiredField view fields produce no column here.
                if (fdi.Name == "DocIcon")
                {
                    fdi.CustomAttributes [PresentationConstants.FIELDATTRIBUTE_IMAGEMONIKER] = true;
                    fdi.Visible = false;
                    fdi.AllowShowHide = false;
                }
                else if (fdi.Name == "SelectedFlag" || fdi.Name == "RequiredField")
                {
                    // already added by AugmentFieldDisplayInfo
                    continue;
                }

                // The link-filename view field is mapped onto the file-leaf-ref column, which is
                // also in the system-field table, so both its accessor and its name change.
                if (fdi.Name == SPConstants.PROP_LINK_FILENAME)
                {
                    fdi.PropertyAccessor = SPConstants.PROP_FILE_LEAF_REF;
                    fdi.Name = SPConstants.PROP_FILE_LEAF_REF;
                }
                else if (fdi.Name == SPConstants.PROP_FILE_SIZE)
                {
                    // create extended type for size fields representing bytes
                    IECInstance sizeType = 
                        ECPropertyPane.CreateExtendedType (ECPropertyPane.PropertyExtendedType.FileSizeSuffixed.ToString ());
                    // File-size columns get a FileSizeSuffixed extended type whose Standard value
                    // is the enum's integer. They are also right-aligned and typed long.
                    sizeType ["Standard"].IntValue = 
                        (int)ECPropertyPane.PropertyExtendedType.FileSizeSuffixed;
                    fdi.CustomAttributes.Add (ECPropertyPane.PropertyExtendedType.FileSizeSuffixed.ToString(), sizeType);
                    fdi.Align = ECAlign.Right;
                    fdi.Type = typeof (long);
                }
                else if (fdi.Name == SPConstants.PROP_MODIFIED)
                {
                    fdi.Type = typeof (DateTime);
                }
                if (fdi.Visible && !firstColumn)
                {
                    fdi.Width = -1;
                    firstColumn = true;
                }
                // ArrayList.Contains and Remove compare with Equals. An equal entry already
                // present is removed, so the view's version appears once, at the end of the list.
                if (fieldDisplayInfos.Contains (fdi))
                    fieldDisplayInfos.Remove (fdi);
                fieldDisplayInfos.Add (fdi);
            }
        }
    }

    class SystemField
    {
        // property names
        public string DocumentPropName;
        public string FolderPropName;
        public string DocLibPropName;
        public bool VisibleIfNoView;

        /// <summary>
        /// Parameter order is library, folder, document, which differs from the field order above.
        /// The static table passes identical names, so the order has no effect there.
        /// </summary>
        public SystemField (string DocLibPropName, string FolderPropName, string DocumentPropName, bool VisibleIfNoView)
        {
            this.DocLibPropName = DocLibPropName;
            this.FolderPropName = FolderPropName;
            this.VisibleIfNoView = VisibleIfNoView;
            this.DocumentPropName = DocumentPropName;
        }
    }
}
