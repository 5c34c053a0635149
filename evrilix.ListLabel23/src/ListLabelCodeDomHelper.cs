/*
 * Builds CodeDom statements that recreate object setup inside a generated method: option calls,
 * property assignments, links between objects and variable declarations. GetObjectName makes
 * unique variable names such as "objText" or "objText2" and records each name with its object's
 * UUID in a Hashtable owned by the caller. GetObjectNameFromID later looks that table up in
 * reverse, so names must be registered before links between them are written. The WriteValue
 * overloads and WriteLinkToMethod add statements that use those variable names.
 */
namespace evrilix.ListLabel23
{
    using System;
    using System.CodeDom;
    using System.Collections;
    using System.Drawing;
    using evrilix.ListLabel23.Dom;
    using evrilix.ListLabel23.DataProviders;
    using System.Reflection;
    
    /// <summary>
    /// do not use!
    /// </summary>
    /// <exclude/>
    internal static class ListLabelCodeDomHelper
    {
        /// <summary>
        /// Appends prefix.ParentComponent.Core.LlSetOption(key, value) to the method. key becomes a
        /// reference to a method argument of that name. value is inserted as raw source text, so it
        /// must already be valid code in the generated method.
        /// </summary>
        internal static void AddOption(CodeMemberMethod method, string prefix, string key, string value)
        {
            CodeExpression[] p = {
                                     new CodeArgumentReferenceExpression(key),
                                     new CodeSnippetExpression(value),
                                 };
            CodeMethodInvokeExpression r = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(prefix + ".ParentComponent" + ".Core"), "LlSetOption", p);
            method.Statements.Add(r);
        }

        /// <summary>
        /// Reverse lookup in a name-to-ID table: returns the first key whose value's text equals
        /// objectID's text, or null when nothing matches. Hashtable enumeration order is
        /// unspecified, so if two names share an ID, which one is returned is not defined.
        /// </summary>
        internal static object GetObjectNameFromID(ref Hashtable ht, object objectID)
        {
            object ID = null;

            foreach( DictionaryEntry DE in ht ) 
            {
                if(objectID.ToString() == DE.Value.ToString())
                {
                    ID = DE.Key;
                    break;
                }
            }

            return ID;
        }

        /// <summary>
        /// Emits parent.LinkTo(linkTo, linkMode). The linked object is written as a variable
        /// reference and the mode as an integer literal.
        /// </summary>
        internal static void WriteLinkToMethod(CodeMemberMethod method, object parentObjectName, object linkToObjectName, int linkMode)
        {
            CodeExpression[] p = {
                                     new CodeVariableReferenceExpression(linkToObjectName.ToString()),
                                     new CodePrimitiveExpression(linkMode),
                                 };
            CodeMethodInvokeExpression r = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(parentObjectName.ToString()), "LinkTo", p);
            method.Statements.Add(r);
        }

        /// <summary>
        /// The ref parameter lets this method create the table when the caller passes null, so
        /// later calls share the same instance.
        /// </summary>
        internal static string GetObjectName(object obj, ref System.Collections.Hashtable objectNames, bool CreateNewObjectName)
        {
            if(objectNames == null)
            {
                objectNames = new Hashtable();
            }

            string objectID = string.Empty;

            // Only objects that are both DomItem and ObjectBase contribute a UUID; any other
            // object is registered with an empty ID.
            if(obj is DomItem && obj is ObjectBase)
            {
                ObjectBase objectBase = (ObjectBase)obj;
                if( objectBase != null )
                {
                    objectID = objectBase.UUID;
                }
            }

            string OBJ = obj.ToString();

            // Keeps the text after the last dot of obj.ToString(), so "A.B.Text" yields "objText".
            // With no dot, LastIndexOf gives -1, the start becomes 0 and the whole string is kept.
            int lastIndexOf = OBJ.LastIndexOf(".") + 1;
            object objectName = "obj" + OBJ.Substring(lastIndexOf, OBJ.Length - lastIndexOf);
            

            // When CreateNewObjectName is false, the base name is returned without being made
            // unique or registered.
            if(CreateNewObjectName)
            {
                if(objectNames.ContainsKey(objectName))
                {
                    // The suffix is 1 plus the number of existing keys containing the base name.
                    // With keys objText and objText2 present, i ends at 3, giving objText3. Keys
                    // like objTextBox also match as substrings and raise the count.
                    int i = 1;
                    foreach( DictionaryEntry DE in objectNames ) 
                    {
                        if(DE.Key.ToString().IndexOf(objectName.ToString()) != -1)
                        {
                            i++;
                        }
                    }
                    objectName = objectName.ToString() + i.ToString();
                }



                objectNames.Add(objectName, objectID);
            }
            return objectName.ToString();
        }

        internal static bool WriteValue(CodeMemberMethod mtd, PropertyInfo p, object value, string objectname)
        {
            // Nothing is emitted for unreadable properties or null values, and the caller sees
            // false.
            if(!p.CanRead || value == null)
                return false;

            // For LlProjectParameterFlag-typed properties, values with bit 4 set are skipped: 5 &
            // 4 == 4 is skipped, while 3 is written. A value whose text is not an integer throws
            // FormatException, which is ignored, and the value is then written.
            if(p.PropertyType.FullName.IndexOf("LlProjectParameterFlag") > 0)
            {
                try
                {
                    if((Convert.ToInt32(value.ToString()) & 4) == 4)
                        return false;
                }
                catch (FormatException)
                {
                }
            }
            


            string propertyName = p.Name;

            CodePropertyReferenceExpression left = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(objectname.ToString()), propertyName);
            CodeAssignStatement statement = null;

            // Only types deriving directly from System.Enum take this path. A combined flags value
            // prints as "A, B", and each part becomes a field reference OR-ed into Type.A |
            // Type.B.
            if(value.GetType().BaseType.FullName == "System.Enum")
            {

              
                CodeExpression flagExpression = null;
                CodeExpression combinedFlags = null;

                string[] flags = value.ToString().Split(',');
                for (int i = 0; i < flags.Length; i++)
                {
                  
                    flagExpression = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(value.GetType().FullName), flags[i].Trim());
                    if (combinedFlags == null)
                        combinedFlags = flagExpression;
                    else
                        combinedFlags = new CodeBinaryOperatorExpression(combinedFlags, CodeBinaryOperatorType.BitwiseOr, flagExpression);
                }
                statement = new CodeAssignStatement(left, combinedFlags);
    
            }
            else if(p.PropertyType.FullName == "System.Drawing.Color")
            {
                Color c = (Color)value;
                int ic = c.ToArgb();
                // Colors are emitted as a FromArgb snippet of their ARGB integer. Opaque white,
                // 0xFFFFFFFF, appears as FromArgb(-1).
                statement = new CodeAssignStatement(left, new CodeSnippetExpression(String.Format("System.Drawing.Color.FromArgb({0})", ic)));
            }
            else
            {
                statement = new CodeAssignStatement(left, new CodePrimitiveExpression(value));
            }

          
            mtd.Statements.Add(statement);
            return true;
        }
           
        /// <summary>
        /// The first expression argument, named right, becomes the assignment target, and the
        /// second, left, becomes the assigned value. Either one being null means nothing is
        /// emitted.
        /// </summary>
        internal static bool WriteValue(CodeMemberMethod mtd, CodeExpression right, CodeExpression left)
        {
            if(right == null)
                return false;
           
            if(left == null)
                return false;
           
            CodeAssignStatement statement = new CodeAssignStatement(right, left);
            mtd.Statements.Add(statement);
            return true;
        }

        /// <summary>
        /// Declares Name as DataType, initialised with new DataType(propertyName, ...collection).
        /// The property reference has no target object, only the name.
        /// </summary>
        internal static CodeVariableDeclarationStatement DeclareVariables(string DataType, string Name, string propertyName, CodeExpressionCollection collection)
        {
            CodeTypeReference codeTypeReference = new CodeTypeReference(DataType);
            CodeVariableDeclarationStatement variableTable = new CodeVariableDeclarationStatement(codeTypeReference, Name);

            CodePropertyReferenceExpression codePropRef = new CodePropertyReferenceExpression();
            codePropRef.PropertyName = propertyName;

            CodeObjectCreateExpression createExpression = new CodeObjectCreateExpression(codeTypeReference, new CodeExpression[] { codePropRef });

            if (collection != null)
                foreach (CodeExpression expr in collection)
                    createExpression.Parameters.Add(expr);

            createExpression.CreateType = codeTypeReference;
            variableTable.InitExpression = createExpression;
            return variableTable;
        }

        internal static CodeVariableDeclarationStatement DeclareVariables(string DataType, string Name, CodeExpressionCollection collection)
        {
            CodeTypeReference codeTypeReference = new CodeTypeReference(DataType);
            CodeVariableDeclarationStatement variableTable = new CodeVariableDeclarationStatement(codeTypeReference, Name);
            // The constructor arguments come only from collection; a null collection gives a
            // parameterless constructor call.
            CodeObjectCreateExpression createExpression = new CodeObjectCreateExpression(codeTypeReference, new CodeExpression[] { });

            if (collection != null)
                foreach (CodeExpression expr in collection)
                    createExpression.Parameters.Add(expr);

            createExpression.CreateType = codeTypeReference;
            variableTable.InitExpression = createExpression;
            return variableTable;
        }
    }
}
