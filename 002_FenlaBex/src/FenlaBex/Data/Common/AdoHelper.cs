/*
 * Declares a static factory that returns null and an instance ExecuteNonQuery whose body is empty.
 */
namespace FenlaBex.Data.Common
{
    public class AdoHelper
    {
        /// <summary>
        /// 子类实现工厂方法
        /// </summary>
        /// <returns></returns>
        public static AdoHelper Create()
        { 
            return null; 
        }
        public void ExecuteNonQuery(string SQL)
        { }
    }
}
