/*
 * Windows Forms designer support for the library's record types. ObjectInstanceConverter builds an
 * InstanceDescriptor from the property names that an IStringListSource value lists.
 * ObjectIstanceSerializer uses that converter to emit a local variable holding the new object,
 * then assigns the variable to the current target expression. Values it cannot handle go to the
 * base CodeDomSerializer. MultilineUITypeEditor edits a string value in a modal form.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Reflection;
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using System.Security.Permissions;
using nsoftware.core;

namespace nsoftware.IBizPay {
	// Supporting Types
	#region Supporting Types

	#region ObjectInstanceConverter
	[HostProtection(SecurityAction.LinkDemand, SharedState = true)]
	internal class ObjectInstanceConverter : ExpandableObjectConverter
	{
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			if (destinationType == typeof(InstanceDescriptor)) {
				return true;
			}

			return base.CanConvertTo(context, destinationType);
		}

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, 
										object value, Type destinationType)
		{
			if ((destinationType == typeof(string)) && (value == null))
			{
				return "(none)";
			}
			if ((destinationType == typeof(InstanceDescriptor)) && 
				value is IStringListSource)
			{
				// The names returned by a() fix both the argument order and the constructor
				// signature; an empty array selects the parameterless constructor.
				string[] properties = ((IStringListSource)value).a(); 
				object[] Args = new Object[properties.Length];
				System.Type[] Types = null;
				if (properties.Length == 0)
					Types = System.Type.EmptyTypes;
				else
				{
					Types = new Type[properties.Length];
					PropertyDescriptorCollection pds = TypeDescriptor.GetProperties(value);
					for (int i=0; i < properties.Length ; i++)
					{
						Args[i] = pds[properties[i]].GetValue(value);
						Types[i] = Args[i].GetType();
						// A byte[] value is looked up as a String parameter in the signature,
						// while the argument itself stays the byte array.
						if (Types[i] == typeof(byte[]))
							Types[i] = typeof(String);
					}
				}
				
				// get the constructor and return the Instance Descriptor
				System.Reflection.ConstructorInfo ci = value.GetType().GetConstructor(Types);
				// Passing true marks the descriptor complete, so the designer needs no further
				// property assignments after construction.
				InstanceDescriptor id = new InstanceDescriptor(ci, Args, true);
				return id;
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}

	#endregion //ObjectInstanceConverter

	#region ObjectIstanceSerializer
	internal class ObjectIstanceSerializer : CodeDomSerializer
	{
		public override object Serialize(IDesignerSerializationManager manager, object value)
		{
			CodeStatementCollection Statements = new CodeStatementCollection();
			// A null value serializes to an empty statement collection rather than going to the
			// base serializer.
			if (value == null) {
				return Statements;
			} else if ((value is IStringListSource) && (((IStringListSource)value).b())) {
				TypeConverter tc = TypeDescriptor.GetConverter(value);
				if (tc.CanConvertTo(typeof(InstanceDescriptor))) {
					InstanceDescriptor id = tc.ConvertTo(value, typeof(InstanceDescriptor)) as InstanceDescriptor;
					if ((id != null) && (id.MemberInfo != null)) {
						ExpressionContext ec = manager.Context[typeof(ExpressionContext)] as ExpressionContext;
						// The pushed copy has a null preset value, so SerializeCreationExpression
						// builds a fresh creation expression; the copy is popped right after.
						manager.Context.Push(new ExpressionContext(ec.Expression, ec.ExpressionType, ec.Owner, null));
						bool isComplete;
						CodeExpression ce = SerializeCreationExpression(manager, value, out isComplete);
						manager.Context.Pop(); 
						string Name = manager.GetName(value);
						if (Name == null) 
							Name = GetUniqueName(manager, value); 
						CodeStatement cs = new CodeVariableDeclarationStatement(value.GetType(), Name, ce);
						CodeExpression vre = new CodeVariableReferenceExpression(Name);
						// Assigns the declared variable to the expression from the outer context,
						// for example the property being serialized.
						CodeStatement cs1 = new CodeAssignStatement(ec.Expression, vre);
						Statements.Add(cs);
						Statements.Add(cs1);
						return Statements;
					}
				}
			}
			return base.Serialize(manager, value);
		}
	}
	#endregion // ObjectIstanceSerializer


	#region MultilineUITypeEditor
	internal class MultilineUITypeEditor : ModalUITypeEditor
	{
        override protected Form CreateForm(object value)
        {
			// The edited value is cast to String, so this editor only handles string properties.
			return new core.ibp41ko((String)value);
		}
        override protected Object GetValue(Form form)
        {
			return ((core.ibp41ko)form).b();
		}
	}
	#endregion //MultilineUITypeEditor

	#endregion // Supporting Types
}
