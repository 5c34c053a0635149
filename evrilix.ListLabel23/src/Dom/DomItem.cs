using System;
using System.Linq;
using System.CodeDom;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Base class for all domitems
    /// </summary>
    public class DomItem
    {
        /// <summary>
        /// ListLabel instance of this item
        /// </summary>
        internal ListLabel internalParentComponent;
        /// <summary>
        /// ListLabel instance of this item
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ListLabel ParentComponent
        {
            get { return internalParentComponent; }
        }
        /// <summary>
        /// Handle for this item
        /// </summary>
        protected IntPtr domHandle;

        /// <summary>
        /// Standard constructor
        /// </summary>
        protected DomItem()
        {
        }
        /// <summary>
        /// This constructor is used internally only
        /// </summary>
        /// <param name="parent"> </param>
        /// <param name="handle"></param>
        internal DomItem(ListLabel parent, IntPtr handle)
        {
            // The parent and handle are stored exactly as given, with no check here that the
            // handle refers to a live native object.
            internalParentComponent = parent;

            this.domHandle = handle;
        }

        /// <summary>
        /// ListLabel instance of this item
        /// </summary>
        internal ListLabel Parent
        {
            get { return internalParentComponent; }
        }
        /// <summary>
        /// Handle for this item
        /// </summary>
        internal IntPtr Handle
        {
            get { return domHandle; }
        }


        /// <summary>
        /// Starts as an empty string rather than null, so code reading InternalObjectType does not
        /// have to check for null.
        /// </summary>
        internal string internalObjectType = string.Empty;

        /// <summary>
        /// Object type of this item
        /// </summary>
        internal string InternalObjectType
        {
            get { return internalObjectType; }
            set { internalObjectType = value; }
        }

        /// <summary>
        /// Determines if a named property exists
        /// </summary>
        /// <param name="propertyName">Property that should be checked</param>
        /// <returns>Property exists: true or false</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual bool PropertyExists(string propertyName)
        {
            // Virtual so that a subclass can report a wrapper-only property name as existing.
            // ObjectInputEdit does this for DefaultValue, which the native layer stores under a
            // different name.
            return LlCore.PropertyExists(domHandle, propertyName);
        }

        /// <summary>
        /// Determines if a named object exists
        /// </summary>
        /// <param name="objectName">Object that should be checked</param>
        /// <returns>Object exists: true or false</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ObjectExists(string objectName)
        {
            return LlCore.ObjectExists(domHandle, objectName);
        }

        /// <summary>
        ///  Returns a string containing the value of propertyName.
        /// </summary>
        /// <param name="propertyName">Property whose value is to be returned.</param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string GetProperty(string propertyName)
        {
            return GetProperty(propertyName, true);
        }

        /// <summary>
        ///  Returns a string containing the value of propertyName.
        /// If an exception is thrown due to an invalid property being requested and
        /// throwException is set to false, then string.empty is returned.
        /// </summary>
        /// <param name="propertyName"></param>
        /// <param name="throwException"></param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string GetProperty(string propertyName, bool throwException)
        {
            try
            {
                // The value comes back as the native layer's string. Typed wrappers such as
                // LayerId convert it afterwards.
                return LlCore.LlDomGetProperty(domHandle, propertyName);
            }
            catch
            {
                // This catches every exception, not only unknown-property errors. With
                // throwException false, a failed read and a genuinely empty value both come back
                // as an empty string.
                if (throwException == true)
                    throw;

                return string.Empty;
            }
        }

        /// <summary>
        ///  Modifies the value of the propertyName property. 
        /// </summary>
        /// <param name="propertyName">Name of the property that should be modified.</param>
        /// <param name="propertyValue">New value for the property.</param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetProperty(string propertyName, string propertyValue)
        {
            SetProperty(propertyName, propertyValue, true);
        }

        /// <summary>
        /// Modifies the value of the propertyName property. 
        /// </summary>
        /// <param name="propertyName">Name of the property that should be modified.</param>
        /// <param name="propertyValue">New value for the property.</param>
        /// <param name="throwException">If an exception is thrown due to an invalid operation (i.e.  an invalid propertyName is used or an invalid propertyValue is passed), 
        /// then the exception will be thrown if throwException is set to true and it will be ignored if throwException is set to false.</param>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetProperty(string propertyName, string propertyValue, bool throwException)
        {
            try
            {
                // With throwException false, a failed write is swallowed and nothing tells the
                // caller that the value was not stored.
                LlCore.LlDomSetProperty(domHandle, propertyName, propertyValue);
            }
            catch
            {
                if (throwException == true)
                    throw;
            }
        }

        internal DomItem this[int index]
        {
            get
            {
                // A negative index returns null before the native layer is called.
                if (index < 0)
                    return null;
                try
                {
                    // Every access builds a new wrapper around the returned handle, so two reads
                    // of the same index give two distinct instances.
                    IntPtr newHandle = LlCore.LlDomGetSubObject(domHandle, index);
                    return new DomItem(internalParentComponent, newHandle);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    // Only an unknown-property error becomes null. Any other native error still
                    // reaches the caller.
                    return null;
                }
            }
        }

        internal bool PropertyHasDefaultValue(string propertyName)
        {
            try
            {
                //Check if object or item has a default value property being different
                //from the current property
                if (!(ObjectExists(propertyName) && PropertyExists(propertyName)))
                    return false;
                // Both existence checks have passed at this point, so the throwing variant of
                // GetObject is used.
                DomItem newItem = GetObject(propertyName, true);
                if (!newItem.PropertyExists("DefaultValue"))
                    return false;
                // The comparison is plain string equality. A default of "0" matches a current
                // value of "0", but not "False" or " 0".
                return newItem.GetProperty("DefaultValue") == GetProperty(propertyName);
            }
            catch (ListLabelException)
            {
                // Any engine error counts as "not default", so GenerateCode still exports the
                // property instead of dropping it.
                return false;
            }
        }

        internal int ItemCount
        {
            get { return LlCore.LlDomGetSubObjectCount(domHandle); }
        }

        internal DomItem CreateSubobject(int index, string objectName)
        {
            // The index goes to the native layer unchecked. Range rules are whatever the native
            // call enforces.
            IntPtr itemHandle = LlCore.LlDomCreateSubObject(domHandle, index, objectName);
            return new DomItem(internalParentComponent, itemHandle);
        }

        internal DomItem GetObject(string objectName, bool throwException = true)
        {
            try
            {
                // The caller chooses between an exception and a null result. Every exception type
                // is treated the same way.
                IntPtr newHandle = LlCore.LlDomGetObject(domHandle, objectName);
                return new DomItem(internalParentComponent, newHandle);
            }
            catch
            {
                if (throwException == true)
                    throw;

                return null;
            }
        }

        /// <summary>
        /// Base implementation of GenerateCode
        /// </summary>
        /// <param name="method">The method to generate code for</param>
        /// <param name="prefix">The prefix to use for new objects</param>
        public virtual void GenerateCode(CodeMemberMethod method, string prefix)
        {
            //This flag avoids auto corrections and forces "pure export"
            ListLabelCodeDomHelper.AddOption(method, prefix, "LlOption.NoAutoPropertyCorrection", "1");

            // The real export runs between the two option writes, so every property is emitted
            // exactly as stored.
            GenerateCode(method, prefix, null);

            // Auto property correction is switched back on after the export, so later edits
            // through this component are corrected again.
            ListLabelCodeDomHelper.AddOption(method, prefix, "LlOption.NoAutoPropertyCorrection", "0");
        }
        /// <summary>
        /// This is the default bahaviour when exporting properties
        /// </summary>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        internal virtual bool ExportProperty(string propertyName)
        {
            return true;
        }

        internal virtual void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            DomItem item = null;

            // Reflection returns the public properties of the runtime type, including inherited
            // ones. Subclass properties are therefore exported as well.
            PropertyInfo[] properties = GetType().GetProperties();
            foreach (PropertyInfo property in properties)
            {
                // Wrapper properties with no native property or sub-object of the same name are
                // skipped, so reflection only drives names the engine knows.
                if (!(PropertyExists(property.Name) || ObjectExists(property.Name)))
                    continue;

                //object is a list label 23 collection
                if (property.PropertyType.IsSubclassOf(typeof(DomCollectionBase)))
                {
                    // Nested collections extend the prefix with the property name. For example,
                    // prefix "obj" and property "Paragraphs" give "obj.Paragraphs".
                    DomCollectionBase collection = (DomCollectionBase)property.GetValue(this, null);
                    if (collection != null)
                        collection.GenerateCode(method, prefix + "." + property.Name, ref objectNames);
                }
                //object is a list label 23 entity
                else if (property.PropertyType.IsSubclassOf(typeof(DomItem)))
                {
                    item = (DomItem)property.GetValue(this, null);
                    if (item != null)
                        item.GenerateCode(method, prefix + "." + property.Name, objectNames);
                }
                //object is a property
                else if (property.CanWrite && property.CanRead)
                {
                    try
                    {
                        //first check, if the property exists
                        if (PropertyExists(property.Name) && ExportProperty(property.Name))
                        {
                            //check if the default value corresponds to the current property value. 
                            if (PropertyHasDefaultValue(property.Name))
                                continue;
                            
                            // The value is read through the wrapper getter, so aliases such as
                            // DefaultValue produce code against the wrapper property name.
                            object value = property.GetValue(this, null);
                            //Write value
                            ListLabelCodeDomHelper.WriteValue(method, property, value, prefix);
                        }
                    }
                    catch (TargetInvocationException)
                    {
                        //SetProperty caused an exception. 
                        if (property.PropertyType == typeof(string))
                        {
                            // A string property whose getter threw is left out of the generated
                            // code. For any other type, the failure aborts the export.
                            continue;
                        }
                        else
                        {
                            throw;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies all properties from a source item to the current item
        /// </summary>
        /// <param name="source">The source item to copy from</param>
        public virtual void CopyFrom(DomItem source)
        {
            // The option is set before the type check so that the finally block always restores
            // it, even when the check throws.
            this.internalParentComponent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

            try
            {
                // Both items must be of the same runtime type. This is why iterating over the
                // source type's properties also fits this item.
                if (!Helper.ObjectsAreOfEqualType(this, source))
                {
                    throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
                }

                //First, copy the properties (assumes that a DomObject has no class level sub properties, i.e. that the base class has less properties than a specialized object)
                PropertyInfo[] properties = source.GetType().GetProperties();
                foreach (PropertyInfo property in properties)
                {
                    //Only assign read- and writeable properties
                    if (!(property.CanRead && property.GetIndexParameters().Length == 0))
                    {
                        continue;
                    }
                    //object is a list label 23 collection
                    if (property.PropertyType.IsSubclassOf(typeof(DomCollectionBase)))
                    {
                        DomCollectionBase sourceCollection = (DomCollectionBase)property.GetValue(source, null);
                        DomCollectionBase currentCollection = (DomCollectionBase)property.GetValue(this, null);
                        // A sub-collection is copied only when both sides have one. Otherwise it
                        // is silently left as it is.
                        if (sourceCollection != null && currentCollection != null)
                            currentCollection.CopyFrom(sourceCollection);
                    }
                    //object is a list label 23 entity
                    else if (property.PropertyType.IsSubclassOf(typeof(DomItem)))
                    {
                        DomItem sourceItem = (DomItem)property.GetValue(source, null);
                        DomItem currentItem = (DomItem)property.GetValue(this, null);
                        // A nested item is copied recursively only when both sides return a
                        // non-null item.
                        if (currentItem != null && sourceItem != null)
                            currentItem.CopyFrom(sourceItem);
                    }
                    //object is a property
                    else
                    {
                        //first check, if the property exists, as copying from does not guarantee this 
                        //(Example: Both basic report object types Rectangle and Ellipse have a Linetype property, because both derive from a base class called BorderObject. 
                        //However, only the specialized versions of Rectangle and Ellipse have a Cicle property (because only for them the property is valid), 
                        //so copying the property from Rectangle to Ellipse would cause an exception if done so blindly.)
                        if (property.CanWrite && PropertyExists(property.Name))
                        {
                            object valueSource = property.GetValue(source, null);
                            object valueCurrent = property.GetValue(this, null);

                            // Values are compared by their ToString form. A null on either side
                            // skips the property, and equal values skip a redundant native write.
                            if (valueSource != null && valueCurrent != null && valueCurrent.ToString() != valueSource.ToString())
                            {
                                try
                                {
                                    // The write goes through the wrapper setter, so any mapping
                                    // the setter does, such as an alias name, still applies.
                                    property.SetValue(this, valueSource, null);
                                }
                                catch (TargetInvocationException exc)
                                {
                                    //source object did not use autocorrect. The copy might not be possible.
                                    if (!(exc.InnerException is LL_Expression_Exception))
                                        throw;
                                    LoggingHelper.LogExceptionDetails(exc, source.ParentComponent.Logger);
                                }  
                            }
                        }
                    }
                }
            }
            finally
            {
                // This runs on every exit path, so auto correction is always switched back on
                // after a copy attempt.
                this.internalParentComponent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection,
                0);
            }
        }

        /// <summary>
        /// Copies all properties from a source item to the current item
        /// </summary>
        /// <param name="source">The source item to copy from</param>
        /// <param name="subCells">Copy all subcells of a table</param>
        /// <remarks>This method is used internally only</remarks>
        internal virtual void CopyFrom(DomItem source, bool subCells = false)
        {
            // This internal overload has the same steps as the public one. It differs only in that
            // every setter failure below is logged instead of rethrown.
            this.internalParentComponent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

            try
            {
                if (!Helper.ObjectsAreOfEqualType(this, source))
                {
                    throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
                }

                //First, copy the properties (assumes that a DomObject has no class level sub properties, i.e. that the base class has less properties than a specialized object)
                PropertyInfo[] properties = source.GetType().GetProperties();
                foreach (PropertyInfo property in properties)
                {
                    //Only assign read- and writeable properties
                    if (!(property.CanRead && property.GetIndexParameters().Length == 0))
                    {
                        continue;
                    }
                    //object is a list label 23 collection
                    if (property.PropertyType.IsSubclassOf(typeof(DomCollectionBase)))
                    {
                        DomCollectionBase sourceCollection = (DomCollectionBase)property.GetValue(source, null);
                        DomCollectionBase targetCollection = (DomCollectionBase)property.GetValue(this, null);
                        // Collections are copied only when both sides expose one.
                        if (sourceCollection != null && targetCollection != null)
                            targetCollection.CopyFrom(sourceCollection);
                    }
                    //object is a list label 23 entity
                    else if (property.PropertyType.IsSubclassOf(typeof(DomItem)))
                    {
                        DomItem sourceItem = (DomItem)property.GetValue(source, null);
                        DomItem targetItem = (DomItem)property.GetValue(this, null);
                        if (sourceItem != null && targetItem != null)
                            targetItem.CopyFrom(sourceItem);
                    }
                    //object is a property
                    else
                    {
                        //first check, if the property exists, as copying from does not guarantee this 
                        //(Example: Both basic report object types Rectangle and Ellipse have a Linetype property, because both derive from a base class called BorderObject. 
                        //However, only the specialized versions of Rectangle and Ellipse have a Cicle property (because only for them the property is valid), 
                        //so copying the property from Rectangle to Ellipse would cause an exception if done so blindly.)
                        if (property.CanWrite && PropertyExists(property.Name))
                        {
                            object valueSource = property.GetValue(source, null);
                            object valueCurrent = property.GetValue(this, null);

                            if (valueSource != null && valueCurrent != null && valueCurrent.ToString() != valueSource.ToString())
                            {
                                // Any setter failure is logged against the source's logger and the
                                // loop continues with the next property.
                                try
                                {
                                    property.SetValue(this, valueSource, null);
                                }
                                catch (TargetInvocationException exc)
                                {
                                    //source object did not use autocorrect. The copy might not be possible.
                                    LoggingHelper.LogExceptionDetails(exc, source.ParentComponent.Logger);
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Restores auto correction on every exit path, as the public overload does.
                this.internalParentComponent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection,
                0);
            }
        }
    }
}
