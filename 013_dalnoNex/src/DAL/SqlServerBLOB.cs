/*
 * Stores and retrieves binary image data in a SQL Server table named Image, keyed by img_name.
 * Both operations open their own SqlConnection from the supplied connection string, run one
 * parameterised command and close the connection before returning. Failures are rethrown as plain
 * Exceptions whose message names the failing method.
 */
using System;

using System.Data.SqlClient;
using System.Reflection;

namespace dalnoNex.DAL
{
    class SqlServerBLOB
    {
        #region Private Functions

        /// <summary>
        /// Inserts one row holding the name, raw bytes and content type, and returns
        /// ExecuteNonQuery's affected-row count, which is 1 for a successful insert. Name and type
        /// parameters are declared as VarChar(50).
        /// </summary>
        private int SaveToDB(string sConnectString, string sImageName, byte[] image, string sImageType)
        {
            try
            {
                SqlConnection cn = new SqlConnection(sConnectString);
                SqlCommand sqlCmd = new SqlCommand("INSERT INTO Image (img_name,img_data,img_contenttype) " + "VALUES ( @img_name, @img_data,@img_contenttype )", cn);
                // Add the parameters to the parameters container of the Command object
                SqlParameter x_sqlParameterImg_Name = new SqlParameter("@img_name", System.Data.SqlDbType.VarChar, 50);
                x_sqlParameterImg_Name.Value = sImageName;
                sqlCmd.Parameters.Add(x_sqlParameterImg_Name);

                SqlParameter x_sqlParameterImgData = new SqlParameter("@img_data", System.Data.SqlDbType.Image);
                x_sqlParameterImgData.Value = image;
                sqlCmd.Parameters.Add(x_sqlParameterImgData);

                SqlParameter x_sqlParameterImgContentType = new SqlParameter("@img_contenttype", System.Data.SqlDbType.VarChar, 50);
                x_sqlParameterImgContentType.Value = sImageType;
                sqlCmd.Parameters.Add(x_sqlParameterImgContentType);

                cn.Open();
                // The connection is opened immediately before execution and closed straight after,
                // so it is held only for the duration of the INSERT.
                int iRetVal = sqlCmd.ExecuteNonQuery();
                cn.Close();

                return iRetVal;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }

        }

        #endregion Private Functions

        #region Public Functions

        public byte[] GetFromDB(string sConnectString, string sImageName)
        {
            // A one-byte array is the 'not found' result, so callers cannot tell it apart from a
            // stored image that is exactly one byte long.
            byte[] bNullArray = new byte[1];
            byte[] image = bNullArray;
            try
            {
                //Set up a sql select string for retrieving the required image   
                string strQry = "SELECT img_data, img_contenttype FROM Image " + "WHERE img_name = @img_name;";

                SqlConnection cn = new SqlConnection(sConnectString);
                SqlCommand sqlCmd = new SqlCommand(strQry, cn);
                SqlParameter x_sqlParameterImg_Name = new SqlParameter("@img_name", System.Data.SqlDbType.VarChar);
                // A null name is sent as an empty string, so it matches rows whose img_name is
                // empty rather than failing.
                x_sqlParameterImg_Name.Value = sImageName ?? "";
                sqlCmd.Parameters.Add(x_sqlParameterImg_Name);
                cn.Open();
                //Retrieve the image contained in the matching record
                SqlDataReader dr = sqlCmd.ExecuteReader();
                // Only the first matching row is read, so duplicate names return whichever row the
                // server yields first. A NULL img_data makes the byte[] cast throw, which the
                // catch reports.
                if (dr.Read())
                {
                    image = (byte[])dr["img_data"];
                    cn.Close();
                    return image;
                }
                //Clean up objects
                cn.Close();
                // Reached when no row has that name.
                return bNullArray;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }


        #endregion Public Functions

    }
}
