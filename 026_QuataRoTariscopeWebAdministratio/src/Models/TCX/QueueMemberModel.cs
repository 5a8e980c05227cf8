/*
 * One possible queue member, with an Id, a _str text, and typed values for first and last name,
 * name, number and skill group.
 */
namespace QuataRo.Tariscope.WebAdministration.TCX.Models.TCX
{
    public class QueueMemberModel
    {
		public string Id { get; set; }

		public string _str { get; set; }

		public TCXResponseValueModel FirstName { get; set; }

		public TCXResponseValueModel LastName { get; set; }

		public TCXResponseValueModel Name { get; set; }

		public TCXResponseValueModel Number { get; set; }
		
		public TCXResponseValueModel SkillGroup { get; set; }

		/// <summary>
		/// Creates all five value holders, so a new instance has none of them null.
		/// </summary>
		public QueueMemberModel()
		{
			FirstName = new TCXResponseValueModel();
			LastName = new TCXResponseValueModel();
			Name = new TCXResponseValueModel();
			Number = new TCXResponseValueModel();
			SkillGroup = new TCXResponseValueModel();
		}



	}
}
