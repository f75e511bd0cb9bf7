using System;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace SelnoTix.Utilities.TormeLix
{
    /// <summary>
    /// Provides routines to deep copy an object
    /// </summary>
    public static class ObjectCopier
    {
        /// <summary>
        /// Perform a deep Copy of the object using Binary Serialization.
        /// </summary>
        /// <typeparam name="T">The type of object being copied</typeparam>
        /// <param name="source">The object instance to copy</param>
        /// <returns>The copied object</returns>
        public static T Clone<T>(T source)
        {
            // The check is on the declared T, not the runtime type, so a serializable T holding a
            // non-serializable member still fails during Serialize.
            if (!typeof(T).IsSerializable)
            {
                throw new ArgumentException("The type must be serializable.", "source");
            }

            // Don't serialize a null object, simply return the default for that object
            if (Object.ReferenceEquals(source, null))
                return default(T);

            // Perform the clone using BinaryFormatter
            IFormatter formatter = new BinaryFormatter();
            // The stream is kept in a variable of type Stream so that Seek and Deserialize work
            // through the base type.
            Stream stream;
            // Deserialize runs inside the using block because it needs the stream still open; the
            // copy is returned before disposal.
            using (stream = new MemoryStream())
            {
                // Serialize the object provided
                formatter.Serialize(stream, source);

                // Set position of stream back to start
                stream.Seek(0, SeekOrigin.Begin);

                // Return the result
                return (T)formatter.Deserialize(stream);
            }
        }
    }
}
