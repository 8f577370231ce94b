using System.Data;
using System.Collections.Generic;

namespace RaldaZa.NetExtension.Interface
{
    /// <summary>
    /// 数据库连接接口。
    /// </summary>
    public interface ISqlDB
    {
        #region 事务
        /// <summary>
        /// 开始事务。
        /// </summary>
        void BeginTransaction();

        /// <summary>
        /// 提交事务。
        /// </summary>
        void CommitTransaction();

        /// <summary>
        /// 回滚事务。
        /// </summary>
        void RollbackTransaction();

        #endregion

        #region SQL语句执行

        #region 执行SQL查询
        /// <summary>
        /// 执行SQL查询。
        /// </summary>
        /// <param name="sqlQuery">执行查询的SQL语句。</param>
        /// <returns>返回查询到的数据。</returns>
        DataTable ExecuteQuerySQL(string sqlQuery);

        /// <summary>
        /// 执行SQL查询。
        /// </summary>
        /// <param name="sqlQuery">执行查询的SQL语句。</param>
        /// <param name="parameters">参数集，排列顺序必须与SQL中待查询条件的排列顺序一致。</param>
        /// <returns>返回查询到的数据。</returns>
        DataTable ExecuteQuerySQL(string sqlQuery, params object[] parameters);

        /// <summary>
        /// 执行SQL查询。
        /// </summary>
        /// <param name="sqlQuery">执行查询的SQL语句。</param>
        /// <param name="parameters">参数集，排列顺序必须与SQL中待查询条件的排列顺序一致。</param>
        /// <returns>返回查询到的数据。</returns>
        DataTable ExecuteQuerySQL(string sqlQuery, IEnumerable<object> parameters);

        #endregion

        #region 执行SQL语句，增、删、改
        /// <summary>
        /// 执行SQL语句，增、删、改
        /// </summary>
        /// <param name="sqlNonQuery">增、删、改SQL语句。</param>
        /// <param name="commit">是否提交。</param>
        /// <returns>执行结果，-1为执行出错，非负数则为受影响的行数。</returns>
        int ExecuteNonQuerySQL(string sqlNonQuery, bool commit);

        /// <summary>
        /// 执行SQL语句，增、删、改
        /// </summary>
        /// <param name="sqlNonQuery">增、删、改SQL语句。</param>
        /// <param name="commit">是否提交。</param>
        /// <param name="parameters">参数集，排列顺序必须与SQL中待查询条件的排列顺序一致。</param>
        /// <returns>执行结果，-1为执行出错，非负数则为受影响的行数。</returns>
        int ExecuteNonQuerySQL(string sqlNonQuery, bool commit, IEnumerable<object> parameters);

        /// <summary>
        /// 执行SQL语句，增、删、改
        /// </summary>
        /// <param name="sqlNonQuery">增、删、改SQL语句。</param>
        /// <param name="commit">是否提交。</param>
        /// <param name="parameters">参数集，排列顺序必须与SQL中待查询条件的排列顺序一致。</param>
        /// <returns>执行结果，-1为执行出错，非负数则为受影响的行数。</returns>
        int ExecuteNonQuerySQL(string sqlNonQuery, bool commit, params object[] parameters);
        #endregion

        #endregion
    }
}
