/*
 * Inserts a title block attribute as a SharePoint list item. It copies the field name, title, type
 * and value into a fresh instance of the same class, and turns the type into "String" when the
 * value does not parse as the stated type. It then takes the list ID from an item-in-list
 * relationship and hands the write to a plain SPListItem. Finally it copies the new instance ID
 * back onto this item.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence.Operations;
using Bentley.Exceptions;

using Bentley.ECSystem.Repository;


namespace Bentley.ECOM.SharePointPlugin
{
	internal class SPTitleBlockItem : SPListItem
		{
		/// <summary>
		/// Initializes a new instance of the <see cref="SPTitleBlockItem"/> class.
		/// </summary>
		internal SPTitleBlockItem ()
			: base (FSObjectType.ANY)
			{
			}

		/// <summary>
		/// Create a new List item to house the title block attribute
		/// </summary>
		/// <param name="connection">The repository connection to use.</param>
		/// <param name="writeModifiers">The write modifiers to use.</param>
		/// <param name="comments">The comments.</param>
		/// <param name="insertOperation">The insert operation.</param>
		internal override void Insert (RepositoryConnection connection, WriteModifiers writeModifiers, string comments,
			InsertOperation insertOperation)
			{
			// The field name property must be present, or the insert is rejected before any other
			// work.
			if (Instance.GetPropertyValue (SPConstants.PROP_FIELD_NAME) == null)
				{
				throw ThrowingPolicy.Apply (new ResourceRequiredException ());
				}

			string dataType = null;
			string value = null;

			IECPropertyValue pv = null;
			if (null != (pv = Instance.GetPropertyValue (SPConstants.PROP_FIELD_TYPE)) && !pv.IsNull)
				{
				dataType = pv.StringValue;
				}
			if (null != (pv = Instance.GetPropertyValue (SPConstants.PROP_FIELD_VALUE)) && !pv.IsNull)
				{
				value = pv.StringValue;
				}
			// validate the parsing of the given value against the stated type.  Otherwise, set it to string.
			if ("DateTime" == dataType)
				{
				System.DateTime dt;
				if (null != value && !System.DateTime.TryParse (value, out dt))
					{
					dataType = "String";
					}
				}
			else if ("Boolean" == dataType)
				{
				bool b;
				if (null != value && !bool.TryParse (value, out b))
					{
					dataType = "String";
					}
				}
			else if ("Integer" == dataType)
				{
				int i;
				// For example, "Integer" with value "12a" fails int.TryParse and is stored as
				// "String". A null value keeps the stated type.
				if (null != value && !int.TryParse (value, out i))
					{
					dataType = "String";
					}
				}
			else
				{
				// A missing or unrecognised type always becomes "String".
				dataType = "String";
				}

			// Only the properties copied below reach the new instance.
			IECInstance instance = Instance.ClassDefinition.CreateInstance ();
			instance[SPConstants.PROP_FIELD_TYPE].StringValue = dataType;
			instance[SPConstants.PROP_FIELD_VALUE].StringValue = value;

			if (!Instance[SPConstants.PROP_TITLE].IsNull)
				instance[SPConstants.PROP_TITLE].StringValue = Instance[SPConstants.PROP_TITLE].StringValue;
			instance[SPConstants.PROP_FIELD_NAME].StringValue = Instance[SPConstants.PROP_FIELD_NAME].StringValue;

			string listId = null;
			foreach (IECRelationshipInstance relInstance in Instance.GetRelationshipInstances ())
				{
				if (relInstance.ClassDefinition.Name == SPConstants.REL_CLASS_ITEM_IN_LIST)
					{
					// The target ID reads "listId:…", so the list ID is the text before the first
					// colon. If several matches exist, the last one wins.
					listId = relInstance.Target.InstanceId.Split (':')[0];
					}
				}

			if (null == listId)
				{
				throw ThrowingPolicy.Apply (new System.ArgumentNullException ("Must include list ID or relationship to a list"));
				}

			SPListItem spitem = new SPListItem (FSObjectType.ANY);
			spitem.Instance = instance;
			spitem.Insert (connection, writeModifiers, listId, comments, insertOperation);
			// Copying the ID back lets the caller see the ID given on insert.
			this.Instance.InstanceId = spitem.Instance.InstanceId;
			}
		}
}
