using System;
using System.Reflection.Emit;
using System.Data.OleDb;

namespace dalnoNex.DAL
{
    /// <summary>
    /// Provides OLE functions to access/modify an Image table. 
    /// </summary>
    /// <remarks>
    /// You can use this class to insert/get images from an Image table through an OLE DB connection.
    /// </remarks>
    internal class OleBLOB
    {
        private int SaveToDB(string sConnectString, string sImageName, byte[] image, string sImageType)
        {
            try
            {
                //creates the connection object
                OleDbConnection conn = new OleDbConnection(sConnectString);
                //creates the command object
                OleDbCommand comm = new OleDbCommand(
                    "INSERT INTO Image (img_name,img_data,img_contenttype) VALUES ( @img_name, @img_data,@img_contenttype )",
                    conn);
                //Creates the Image name parameter
                OleDbParameter myParam1 = new OleDbParameter(
                    "@img_name",
                    System.Data.OleDb.OleDbType.VarChar,
                    50);
                myParam1.Value = sImageName;
                //Adds the image name parameter to the collection
                comm.Parameters.Add(myParam1);
                //create the image parameter
                OleDbParameter myParam2 = new OleDbParameter(
                    "@img_data",
                    System.Data.OleDb.OleDbType.LongVarBinary);
                myParam2.Value = image;
                comm.Parameters.Add(myParam2);
                //Create the type parameter
                OleDbParameter myParam3 = new OleDbParameter(
                    "@img_contenttype",
                        System.Data.OleDb.OleDbType.VarChar,
                        50);
                myParam3.Value = sImageType;
                //adds the type paramter to the collection
                comm.Parameters.Add(myParam3);
                conn.Open();
                //executes the query
                int returnValue = comm.ExecuteNonQuery();
                conn.Close();
                return returnValue;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }

        /// <summary>
        /// Gets an image from the Image table.
        /// </summary>
        /// <param name="sConnectString">Sql Connection String</param>
        /// <param name="sImageName">Name of the image in the Database</param>
        /// <returns>The image data, or a one-byte array if no image was found</returns>
        /// <remarks>Overloaded Function accepts a database connectstring and an Image Name</remarks>
        public byte[] GetFromDB(string sConnectString, string sImageName)
        {
            byte[] emptyImage = new byte[1];
            try
            {
                string sql = "SELECT img_data, img_contenttype FROM Image WHERE img_name = ?;";
                //creates the connection object
                OleDbConnection conn = new OleDbConnection(sConnectString);
                //creates the command object
                OleDbCommand comm = new OleDbCommand(sql, conn);
                comm.Parameters.AddWithValue("@img_name", (object)sImageName ?? "");
                //db open
                conn.Open();
                OleDbDataReader rs = comm.ExecuteReader();
                //read the image data from the first matching row
                if (rs.Read())
                {
                    byte[] imageData = (byte[])rs["img_data"];
                    rs.Close();
                    conn.Close();
                    return imageData;
                }  
                conn.Close();
                return emptyImage;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
    }
}
