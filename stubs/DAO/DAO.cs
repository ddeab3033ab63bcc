// Stand-in for the host's DAO COM library (DAO.Database, DAO.Recordset): the host contracts in 007 name these
// types only as property types and call none of their members, so they are plain types without members.
namespace DAO
{
    public interface Database { }

    public interface Recordset { }
}
