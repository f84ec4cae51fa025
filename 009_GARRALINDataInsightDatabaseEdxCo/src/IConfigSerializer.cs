/*
 * Reads or writes one configuration object of type T at a file path.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IConfigSerializer<T> 
    {
        T Read(string filePath);
        void Write(string filePath, T config);
    }
}
