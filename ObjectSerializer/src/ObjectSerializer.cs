/*
 * Writes an object to a file with DataContractSerializer and reads it back, with the type argument
 * needing to match between the write and the read.
 */
using System.IO;
using System.Runtime.Serialization;

public class ObjectSerializer
{
    public bool SerializeToFile<T>(T obj, string filePath)
    {
        bool ok = false;

        if (File.Exists(filePath))
        {
            File.Delete(filePath);
        }

        using (var stream = File.Create(filePath))
        {
          DataContractSerializer serializer = new DataContractSerializer(typeof(T));
          serializer.WriteObject(stream, obj);
          // This is reached only after WriteObject returns, and an exception propagates instead of
          // giving false, so the method either returns true or throws.
          ok = true;
        }

        return ok;
    }

    /// <summary>
    /// Deserializeアクセスメソッド
    /// </summary>
    /// <typeparam name="T">型</typeparam>
    /// <param name="filePath">ファイルパス</param>
    public T DeserializeFromFile<T>(string filePath)
    {
        // A missing file gives default(T), such as null for a reference type, without raising an
        // exception.
        T dat = default(T);

        if (File.Exists(filePath))
        {
            // ファイルストリームを開く
            using( var stream = File.OpenRead(filePath) )
            {
              DataContractSerializer serializer = new DataContractSerializer(typeof(T));
              dat = (T)serializer.ReadObject(stream);
            }
        }

        return dat;
    }

}
