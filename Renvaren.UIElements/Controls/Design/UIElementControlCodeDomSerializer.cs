using System;
using System.Collections.Generic;
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

namespace Renvaren.UIElements.Controls.Design
{
    /// <summary>
    /// Code Dom serializer for <see cref="UIElementControl"/>.
    /// </summary>
    public class UIElementControlCodeDomSerializer : CodeDomSerializer
    {
        #region ctors

        /// <summary>
        /// Creates new instance of the serializer
        /// </summary>
        public UIElementControlCodeDomSerializer()
        {
        }

        #endregion ctors

        #region overrides

        /// <summary>
        /// Serializes the given element control.
        /// </summary>
        /// <param name="manager">The serialization manager</param>
        /// <param name="value">The UIElementControl that should be serialized.</param>
        /// <returns>The code dom statements.</returns>
        public override object Serialize(IDesignerSerializationManager manager, object value)
        {
            // Generated statements for this control are followed by calls to SuspendElementLayout
            // and ResumeElementLayout(false).
            if (manager == null || value == null)
            {
                throw new ArgumentNullException((manager == null) ? "manager" : "value");
            }

            // Fetch the base serializer.  We use this to serialize the base properties.
            //
            CodeDomSerializer baseSerializer = (CodeDomSerializer)manager.GetSerializer(typeof(Control), typeof(CodeDomSerializer));
            if (baseSerializer == null)
            {
                return base.Serialize(manager, value);
            }

            // Now invoke the base serializer to generate the code for this individual object.
            //
            object codeObject = baseSerializer.Serialize(manager, value);

            // We should get back a statement collection back from that serializer.  Remember,
            // we need to serialize onto this list because it gets wrapped later inside of the 
            // constructor.
            //
            CodeStatementCollection statements = codeObject as CodeStatementCollection;
            if (statements != null)
            {
                // The order of these two calls does not matter: the "begin" and "end" ordering
                // tags place them around the other statements once they are wrapped later.
                SerializeSuspendElementLayout(manager, statements, value);
                SerializeResumeElementLayout(manager, statements, value);
                return statements;
            }
            return codeObject;
        }
        #endregion overrides

        #region helpers

        public enum StatementOrder
        {
            Begin,
            End
        }

        private void SerializeSuspendElementLayout(IDesignerSerializationManager manager, CodeStatementCollection statements, object control)
        {
            SerializeMethodInvocation(manager, statements, control, "SuspendElementLayout", null, new Type[] {  }, StatementOrder.Begin);
        }
        private void SerializeResumeElementLayout(IDesignerSerializationManager manager, CodeStatementCollection statements, object control)
        {
            CodeExpressionCollection expressions = new CodeExpressionCollection();
            expressions.Add(new CodePrimitiveExpression(false));
            Type[] types = new Type[] { typeof(bool) };
            SerializeMethodInvocation(manager, statements, control, "ResumeElementLayout", expressions, types, StatementOrder.End);
        }
        /// <summary>
        /// Adds the call only when the control's reflection type has a public instance method with
        /// that exact signature, so controls lacking it get no statement.
        /// </summary>
        private void SerializeMethodInvocation(IDesignerSerializationManager manager, CodeStatementCollection statements, object control, string methodName, CodeExpressionCollection parameters, Type[] paramTypes, StatementOrder ordering)
        {
            //turn the runtime types into target types.  Often these
            //are the same, however when the runtime is CF it is always
            //some system (.NET Framework) type.  We must serialize to the
            //target so we must convert to target types.
            paramTypes = ToTargetTypes(control, paramTypes);

            if (TypeDescriptor.GetReflectionType(control).GetMethod(methodName, BindingFlags.Public | BindingFlags.Instance, null, paramTypes, null) != null)
            {
                CodeMethodReferenceExpression methodRef = new CodeMethodReferenceExpression(this.SerializeToExpression(manager, control), methodName);
                CodeMethodInvokeExpression methodInvoke = new CodeMethodInvokeExpression();
                methodInvoke.Method = methodRef;
                if (parameters != null)
                {
                    methodInvoke.Parameters.AddRange(parameters);
                }
                CodeExpressionStatement statement = new CodeExpressionStatement(methodInvoke);
                switch (ordering)
                {
                    case StatementOrder.Begin:
                        statement.UserData["statement-ordering"] = "begin";
                        break;
                    case StatementOrder.End:
                        statement.UserData["statement-ordering"] = "end";
                        break;
                }
                statements.Add(statement);
            }
        }
        /// <summary>
        /// Maps each runtime type through the control's type description provider, so the method
        /// lookup uses the types of the target being serialized.
        /// </summary>
        private static Type[] ToTargetTypes(object context, Type[] runtimeTypes)
        {
            Type[] types = new Type[runtimeTypes.Length];
            for (int i = 0; i < runtimeTypes.Length; i++)
            {
                types[i] = TypeDescriptor.GetProvider(context).GetReflectionType(runtimeTypes[i]);
            }
            return types;
        }

        #endregion helpers
    }
}
