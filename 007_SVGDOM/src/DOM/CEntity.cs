/*
 * Wraps an XmlEntity in a CNode and reads the entity's notation name and its public and system
 * identifiers by casting the held node back to XmlEntity.
 */
namespace DOM
{
	public class CEntity : CNode, IEntity
	{
		public CEntity(System.Xml.XmlEntity entity): base(entity)
		{
			xmlNode = entity;
		}

		#region Entity Members

		public string notationName
		{
			get
			{
				return ((System.Xml.XmlEntity)xmlNode).NotationName;
			}
		}

		public string publicId
		{
			get
			{
				return ((System.Xml.XmlEntity)xmlNode).PublicId;
			}
		}

		public string systemId
		{
			get
			{
				return ((System.Xml.XmlEntity)xmlNode).SystemId;
			}
		}

		#endregion
	}
}
