using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace TexEd_2._0.Tests
{
	/// <summary>
	/// Answers the file dialogs and message boxes that an action opens, as a person would.
	/// </summary>
	static class Dialogs
	{
		/// <param name="answers">For each file dialog in turn, the path to type and accept, or null to cancel.</param>
		/// <returns>The message boxes seen, each as "caption: text".</returns>
		public static List<string> Run(Action action, params string[] answers)
		{
			List<string> messages = new List<string>();
			List<Form> answered = new List<Form>();
			int next = 0;
			using (Timer timer = new Timer { Interval = 100 })
			{
				timer.Tick += delegate
				{
					foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
					{
						string kind = form.GetType().Name;
						if (answered.Contains(form) || (kind != "MessageBoxForm" && kind != "DialogForm"))
							continue;
						answered.Add(form);
						IButtonControl button = form.AcceptButton;
						if (kind == "MessageBoxForm")
							messages.Add(form.Text + ": " + form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
						else
						{
							string answer = answers[next++];
							if (answer == null)
								button = form.CancelButton;
							else
								form.Controls.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = answer;
						}
						// The press comes after this tick, so that a message box that it opens is
						// answered by the next one.
						form.BeginInvoke(new Action(button.PerformClick));
					}
				};
				timer.Start();
				action();
			}
			return messages;
		}
	}
}
