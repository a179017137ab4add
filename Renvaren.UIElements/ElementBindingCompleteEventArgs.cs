using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Provides additional information for the <see cref="ElementBinding"/> object complete operation event.
	/// </summary>
	public class ElementBindingCompleteEventArgs : System.ComponentModel.CancelEventArgs
	{
		ElementBinding binding;
		BindingCompleteContext context;
		string errorText;
		Exception exception;
		BindingCompleteState state;

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingCompleteEventArgs"/> class.
		/// </summary>
		/// <param name="binding">The <see cref="Binding"/>.</param>
		/// <param name="state">The <see cref="BindingCompleteState"/>.</param>
		/// <param name="context">The <see cref="BindingCompleteContext"/>.</param>
		public ElementBindingCompleteEventArgs(ElementBinding binding, BindingCompleteState state, BindingCompleteContext context) 
			: this(binding, state, context, String.Empty, null, false) 
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingCompleteEventArgs"/> class.
		/// </summary>
		/// <param name="binding">The <see cref="Binding"/>.</param>
		/// <param name="state">The <see cref="BindingCompleteState"/>.</param>
		/// <param name="context">The <see cref="BindingCompleteContext"/>.</param>
		/// <param name="errorText">The error text that is sent to the user</param>
		public ElementBindingCompleteEventArgs(ElementBinding binding, BindingCompleteState state, BindingCompleteContext context, string errorText) 
			: this(binding, state, context, errorText, null, true) 
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingCompleteEventArgs"/> class.
		/// </summary>
		/// <param name="binding">The <see cref="Binding"/>.</param>
		/// <param name="state">The <see cref="BindingCompleteState"/>.</param>
		/// <param name="context">The <see cref="BindingCompleteContext"/>.</param>
		/// <param name="errorText">The error text that is sent to the user</param>
		/// <param name="exception">The <see cref="Exception"/>.</param>
		public ElementBindingCompleteEventArgs(ElementBinding binding, BindingCompleteState state, BindingCompleteContext context, string errorText, Exception exception)
			: this(binding, state, context, errorText, exception, true)
		{
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingCompleteEventArgs"/> class.
		/// </summary>
		/// <param name="binding">The <see cref="Binding"/>.</param>
		/// <param name="state">The <see cref="BindingCompleteState"/>.</param>
		/// <param name="context">The <see cref="BindingCompleteContext"/>.</param>
		/// <param name="errorText">The error text that is sent to the user</param>
		/// <param name="exception">The <see cref="Exception"/>.</param>
		/// <param name="cancel">If <c>true</c>, notification should be cancelled.</param>
		public ElementBindingCompleteEventArgs(ElementBinding binding, BindingCompleteState state, BindingCompleteContext context, string errorText, Exception exception, bool cancel) : base(cancel)
		{
			this.binding = binding;
			this.state = state;
			this.context = context;
			// A null error text is stored as an empty string, so ErrorText never returns null.
			this.errorText = (errorText == null) ? String.Empty : errorText;
			this.exception = exception;
		}

		/// <summary>
		/// Gets the <see cref="ElementBinding"/> object for which the event fires.		
		/// </summary>
		public ElementBinding Binding
		{
			get { return binding; }
		}

		/// <summary>
		/// Gets the context for the binding.
		/// </summary>
		public BindingCompleteContext BindingCompleteContext
		{
			get { return context; }
		}

		/// <summary>
		/// Gets the state of binding operation.
		/// </summary>
		public BindingCompleteState BindingCompleteState
		{
			get { return state; }
		}

		/// <summary>
		/// Gets the error text that is sent to the user if a parsing or formatting error occurs.
		/// </summary>
		public string ErrorText
		{
			get { return errorText; }
		}

		/// <summary>
		/// Gets the <see cref="Exception"/> that occurred to prevent successful notification.
		/// </summary>
		public Exception Exception
		{
			get { return exception; }
		}
	}
}
