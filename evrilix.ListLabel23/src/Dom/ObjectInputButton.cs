#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Represents a button input object.
	/// </summary>
	public class ObjectInputButton : ObjectInputBase
	{
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectInputButton"/> class.
		/// </summary>
		public ObjectInputButton(CollectionObjectBases objectCollection) : base(objectCollection)
		{
			// Both public constructors stamp InputObjectType when the object is created, so a new
			// input object becomes a button. The internal constructor wraps an existing item and
			// writes nothing.
			SetProperty("InputObjectType", "3");
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectInputButton"/> class.
		/// </summary>
		public ObjectInputButton(CollectionObjectBases objectCollection, int index) : base(objectCollection, index)
		{
			SetProperty("InputObjectType", "3");
		}

		internal ObjectInputButton(DomItem item) : base(item) { }

		#region Code generation support
		/// <summary>
		/// Emits CodeDom statements that rebuild this button's settings on the expression named by
		/// prefix. objectNames is handed on to nested items and to the action's name lookup.
		/// </summary>
		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
		{
			string varName = "";
			// A typed variable for the action is declared only when ActionType is not "0". The
			// action's own properties are written by the loop at the end either way.
			if (Action.ActionType != "0")
			{
				varName = ListLabelCodeDomHelper.GetObjectName(Action, ref objectNames, true);
				var declareObject = ListLabelCodeDomHelper.DeclareVariables(Action.GetType().ToString(), varName, prefix + ".Action", null);
				method.Statements.Add(declareObject);
			}

			//iterate over properties in order to get all subproperties and creating the input code
			System.Reflection.PropertyInfo[] props = this.GetType().GetProperties();
			foreach (System.Reflection.PropertyInfo prop in props)
			{
				//if the property is derived from DomItem it has sub properties which has to be retrieved recursively 
				if (prop.PropertyType.IsSubclassOf(typeof(DomItem)))
				{
					DomItem tmpItem = (DomItem)prop.GetValue(this, null);
					// Action derives from DomItem but is skipped here. Its properties are emitted
					// separately below, cast to its runtime type.
					if (tmpItem != null && !(tmpItem is PropertyInputButtonActionBase))
					{
						tmpItem.GenerateCode(method, prefix + "." + prop.Name, objectNames);
					}
				}
				//if the property has no sub properties the value can be directly taken and inserted in the code as string
				else
				{
					//We only want to evaluate properties that can be read and written
					if (prop.CanWrite && prop.CanRead)
					{
						object value;
                        // A getter that throws is skipped only for string properties. For any
                        // other type the TargetInvocationException is rethrown and generation
                        // stops.
                        try
                        {
                            value = prop.GetValue(this, null);
                        }
                        catch (System.Reflection.TargetInvocationException)
                        {
                            // Some properties (Text) cannot be read while others (Name) can
                            if (prop.PropertyType == typeof(string))
                            {
                                continue;
                            }
                            else
                            {
                                throw;
                            }
                        }
                        ListLabelCodeDomHelper.WriteValue(method, prop, value, prefix);
					}
				}
			}


			//set action properties
			varName = ListLabelCodeDomHelper.GetObjectName(Action, ref objectNames, true);

			//output action properties
			foreach (System.Reflection.PropertyInfo prop in Action.GetType().GetProperties())
			{
				// Properties whose value is null produce no statement.
				if (prop.CanWrite && prop.GetValue(Action, null) != null)
				{
					
					var target = new System.CodeDom.CodePropertyReferenceExpression();
					target.PropertyName = prop.Name;
                    // Action is typed as the base action class, so the generated target casts
                    // prefix.Action to the concrete action type to reach its derived properties.
                    var cast = new System.CodeDom.CodeCastExpression();
                    System.CodeDom.CodePropertyReferenceExpression targetObj = new System.CodeDom.CodePropertyReferenceExpression();
                    targetObj.PropertyName = "Action";
                    System.CodeDom.CodeVariableReferenceExpression varRef = new System.CodeDom.CodeVariableReferenceExpression();
                    varRef.VariableName = prefix;
                    targetObj.TargetObject = varRef;
                    cast.Expression = targetObj;
                    System.CodeDom.CodeTypeReference typeRef = new System.CodeDom.CodeTypeReference(Action.ToString());
                    cast.TargetType = typeRef;
                    target.TargetObject = cast;
                     
					var value = new System.CodeDom.CodePrimitiveExpression();
					// Every value is emitted as a string literal, whatever the property's declared
					// type.
					value.Value = prop.GetValue(Action, null).ToString();

					ListLabelCodeDomHelper.WriteValue(method, target, value);
				}
			}
		}
		#endregion

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Button` property &raquo; `Button` in help file for details.
		/// </summary>
		public PropertyInputButtonActionBase Action
		{
			get
			{
				return Helper.SafeButtonActionCast(new PropertyInputButtonActionBase(GetObject("Button", true)));
			}
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Font` property &raquo; `Font` in help file for details.
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font", true));
			}
		}

        /// <summary>
        /// Returns or sets the Text that is visible on the button element.
        /// </summary>
        public string Text
        {
            get
            {
                return GetProperty("Text");
            }
            set
            {
                SetProperty("Text", value);
            }
        }
    }
}
