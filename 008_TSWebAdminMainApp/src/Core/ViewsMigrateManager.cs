/*
 * Copies saved view XML files from a folder under local application data into a user folder under
 * the application's Views directory. HasOldViews reports whether that source folder exists.
 * Migrate fills a dialog with the user folders and the source file names. It then copies each
 * checked view under a name prefixed with Resource.Migrated and rewrites the copy's Owner and Name
 * elements.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using TSWebAdmin.MainApp.Operations;
using TSWebAdmin.MainApp.Strings;

namespace TSWebAdmin.MainApp.Core
{
	public class ViewsMigrateManager
	{
		private readonly string RootPath;
		private readonly string UsersPath;
		private readonly string ViewsPath;

		public ViewsMigrateManager()
		{
			RootPath = AppContext.BaseDirectory;
			UsersPath = Path.Combine(RootPath, "Views");
			ViewsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tariscope", "Views");
		}

		public bool HasOldViews()
		{
			return Directory.Exists(ViewsPath);
		}

		public List<string> LoadUsers()
		{
			// User names are the subfolder names of the Views directory, leaving out "Standard".
			var users = Directory.GetDirectories(UsersPath).ToList().Where((i) => { return Path.GetFileName(i) != "Standard"; }).Select((i) => { return Path.GetFileName(i); }).ToList();
			// A fixed account name is added when missing, so the list is never empty.
			if (!users.Contains("webadmin@company.example"))
				users.Add("webadmin@company.example");
			return users;
		}

		public void Migrate()
		{
			MigrateViews viewForm = new MigrateViews();
			viewForm.cbUser.Items.AddRange(LoadUsers().ToArray());
			// Safe as index 0 because LoadUsers always returns at least one name.
			viewForm.cbUser.SelectedIndex = 0;
			// Extensions are stripped for display; a file that is not .xml maps to a missing path
			// later and is skipped.
			viewForm.cblViews.Items.AddRange(Directory.GetFiles(ViewsPath).Select(j => Path.GetFileNameWithoutExtension(j)).ToArray());
			if (viewForm.ShowDialog() == DialogResult.OK)
			{
				Migrate(viewForm.cbUser.SelectedItem as string, viewForm.cblViews.CheckedItems);
			}
		}

		private void Migrate(string SelectedUser, CheckedListBox.CheckedItemCollection views)
		{
			var userpath = Path.Combine(UsersPath, SelectedUser);
			if (!Directory.Exists(userpath))
				Directory.CreateDirectory(userpath);
			int converted = 0;
			foreach (var view in views)
			{
				// Checked names are mapped back to .xml files in the source folder.
				var path = Path.Combine(ViewsPath, view as string + ".xml");
				if (File.Exists(path))
				{
					try
					{
						var name = "[" + Resource.Migrated + "] " + (view as string);
						var cvpath = Path.Combine(userpath, name + ".xml");
						// Overwrites an earlier migrated copy of the same view.
						File.Copy(path, cvpath, true);
						UpdateViewNameAndUser(cvpath, SelectedUser, name);
						converted++;
					}
					catch (Exception ex)
					{
						MessageBox.Show(ex.Message, "Tariscope", MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
				}
			}
			// Reports how many of the checked views were copied.
			MessageBox.Show(string.Format(Resource.CopiedX1fromX2, converted, views.Count), "Tariscope", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		/// <summary>
		/// Only the first Owner and Name elements change; a missing element throws, which Migrate
		/// catches, and that view is then not counted.
		/// </summary>
		private void UpdateViewNameAndUser(string Path, string User, string Name)
		{
			XmlDocument xDoc = new XmlDocument();
			xDoc.LoadXml(File.ReadAllText(Path));
			xDoc.GetElementsByTagName("Owner")[0].InnerText = User;
			xDoc.GetElementsByTagName("Name")[0].InnerText = Name;
			File.WriteAllText(Path, xDoc.OuterXml);
		}
	}
}
