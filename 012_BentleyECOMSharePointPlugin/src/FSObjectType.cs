/*
 * Three kinds of file-system object: a document, a folder, or either.
 */
namespace Bentley.ECOM.SharePointPlugin
{
	enum FSObjectType
		{
		DOCUMENT,
		FOLDER,
		ANY
		}
}
