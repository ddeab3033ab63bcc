/*
 * Holds a field's name, optional foreign name, .NET type, type code, size and value as plain
 * settable properties with no checks. Every constructor chains to the parameterless one, so Name
 * and ForeignName start as empty strings, not null.
 */
using System;
using System.Runtime.InteropServices;

namespace dalnoNex.DAL
{
	/// <summary>
	/// Summary description for DalField.
	/// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class DalField
    {
        private String _Name;
        private String _ForeignName;
        private System.Type _CLSDataType;
        private Constants.DataTypeEnum _DAODataType;
        private int _Size;
        private Object _Value;

        public String Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        public String ForeignName
        {
            get { return _ForeignName; }
            set { _ForeignName = value; }
        }
        public System.Type CLSDataType
        {
            get { return _CLSDataType; }
            set { _CLSDataType = value; }
        }
        public Constants.DataTypeEnum DAODataType
        {
            get { return _DAODataType; }
            set { _DAODataType = value; }
        }
        public int Size
        {
            get { return _Size; }
            set { _Size = value; }
        }
        public Object Value  
        {
            get { return _Value; }
            set { _Value = value; }
        }

        public DalField()
        {
            _Name = "";
            _ForeignName = "";
        }

        public DalField( String pvsName ) : 
            this()
        {
            Name = pvsName;
        }

        public DalField( String pvsName, String pvsForeignName ) : 
            this()
        {
            Name = pvsName;
            ForeignName = pvsForeignName;
        }

        /// <summary>
        /// No constructor sets Size or DAODataType, so they stay 0 and the enum's zero value until
        /// assigned. Only this overload sets the type and value.
        /// </summary>
        public DalField( String pvsName , System.Type pviCLSDataType, Object pvoValue ) :
            this()
        {
            Name = pvsName;
            CLSDataType = pviCLSDataType;
            Value = pvoValue;
        }

    }
}
