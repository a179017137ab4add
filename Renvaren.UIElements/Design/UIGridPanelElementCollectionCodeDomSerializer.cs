/*
 * Writes designer code that fills a grid panel's element collection with one Add call per element,
 * carrying its grid cell. Each value is emitted as an expression, cast to
 * Renvaren.UIElements.UIElement when that type resolves. The expression is followed by the column
 * and row from the collection's GetGridPosition, plus both spans when either exceeds one.
 * Components inherited read-only, or inherited into an owner that is itself inherited, are left
 * out.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.CodeDom;
using System.ComponentModel.Design.Serialization;

namespace Renvaren.UIElements.Design
{
	public class UIGridPanelElementCollectionCodeDomSerializer : CollectionCodeDomSerializer
	{
		public UIGridPanelElementCollectionCodeDomSerializer()
			:base()
		{
		}

		protected override object SerializeCollection(IDesignerSerializationManager manager, CodeExpression targetExpression, Type targetType, ICollection originalCollection, ICollection valuesToSerialize)
		{			
			CodeStatementCollection statements = new CodeStatementCollection();
			CodeMethodReferenceExpression addRef = new CodeMethodReferenceExpression(targetExpression, "Add");

			if(valuesToSerialize.Count > 0)
			{
				// Type.GetType with a bare name searches only the calling assembly and mscorlib;
				// if it yields null, no cast is added and no grid position is read.
				Type uielmType = Type.GetType("Renvaren.UIElements.UIElement");

				// Set when the component owning this collection is itself inherited; inherited
				// elements are then skipped.
				bool localized = false;
				ExpressionContext context = manager.Context[typeof(ExpressionContext)] as ExpressionContext;
				if(context != null && context.Expression == targetExpression)
				{
					IComponent comp = context.Owner as IComponent;
					if(comp != null)
					{
						InheritanceAttribute ia = (InheritanceAttribute) TypeDescriptor.GetAttributes(comp) [typeof(InheritanceAttribute)];
						localized = (ia != null && ia.InheritanceLevel == InheritanceLevel.Inherited);
					}
				}

				foreach(object value in valuesToSerialize)
				{
					// Non-components are always serialized; components without an
					// InheritanceAttribute are too.
					bool serialize = !(value is IComponent);
					if(!serialize)
					{
						InheritanceAttribute ia = (InheritanceAttribute) TypeDescriptor.GetAttributes(value) [typeof(InheritanceAttribute)];
						if(ia != null)
						{
							if(ia.InheritanceLevel == InheritanceLevel.InheritedReadOnly)
								serialize = false;
							else
								if(ia.InheritanceLevel == InheritanceLevel.Inherited && localized != false)
									serialize = false;
								else
									serialize = true;
						}
						else
							serialize = true;
					}

					if(serialize)
					{
						CodeMethodInvokeExpression invoke = new CodeMethodInvokeExpression();
						invoke.Method = addRef;

						CodeExpression expr = SerializeToExpression(manager, value);
						if(expr != null && uielmType != null && uielmType.IsAssignableFrom(value.GetType()))
							expr = new CodeCastExpression(uielmType, expr);
						if(expr != null)
						{
							invoke.Parameters.Add(expr);

							object gpos = null;
							if(originalCollection != null && uielmType != null)
								gpos = ReflectionHelper.InvokeMethod(originalCollection, "GetGridPosition", new Type[] { uielmType }, new object[] { value });
							if(gpos != null)
							{
								System.ComponentModel.PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(gpos);
								int column = (int) properties["Column"].GetValue(gpos);
								int row = (int) properties["Row"].GetValue(gpos);
								int columnSpan = (int) properties["ColumnSpan"].GetValue(gpos);
								int rowSpan = (int) properties["RowSpan"].GetValue(gpos);
								invoke.Parameters.Add(new CodePrimitiveExpression(column));
								invoke.Parameters.Add(new CodePrimitiveExpression(row));
								// For example, column 2 and row 1 with spans 1 and 1 emit
								// Add((UIElement)elem, 2, 1), while a column span of 3 emits
								// Add((UIElement)elem, 2, 1, 3, 1).
								if(columnSpan > 1 || rowSpan > 1)
								{
									invoke.Parameters.Add(new CodePrimitiveExpression(columnSpan));
									invoke.Parameters.Add(new CodePrimitiveExpression(rowSpan));
								}
							}
							statements.Add(invoke);
						}
					}
				}				
			}
			return statements;
		}
	}
}
