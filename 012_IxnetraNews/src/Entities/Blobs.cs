/*
 * Defines a named stored credential holding a username and password, and an exception that carries
 * the OlapCube involved in a credential problem. The exception's message is either the value
 * returned by Tx.Get for a tag and up to two parameters, or another exception's message. When the
 * exception is serialized, its cube is written as a deep copy with the server username and
 * password emptied. The deserializing constructor reads that copy back under the same "Cube" key,
 * so both key names must stay in step.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Ixnetra.News.Resources;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for Credential.
    /// </summary>
    [Serializable()]
    public class Credential: BaseStorageElement
    {
        public string Username;
        public string Password;
        public Credential() {}
        /// <summary>
        /// Name is inherited from the storage base class, and id gets a fresh Guid here as for any
        /// new element.
        /// </summary>
        public Credential(string Name, string username, string password)
        {
            this.Name = Name;
            Username = username;
            Password = password;
        }
    }

    #region Exceptions...

    [Serializable()]
    public class CredentialException: Exception
    {
        public CredentialException(string TAG, OlapCube cube) : this(TAG, cube, null, null) { }

        public CredentialException(
            string TAG, 
            OlapCube cube,
            string TAG_PARAMETER
            ) : this(TAG, cube, TAG_PARAMETER, null) {}

        public OlapCube Cube;
        /// <summary>
        /// The two shorter constructors end here, passing null for the parameters they lack.
        /// </summary>
        public CredentialException(
            string TAG, 
            OlapCube cube,
            string TAG_PARAMETER1,
            string TAG_PARAMETER2):
            base(Tx.Get(TAG, TAG_PARAMETER1, TAG_PARAMETER2))
        {
            this.Cube = cube;
        }
        /// <summary>
        /// Only ex.Message is kept, not ex itself, so ex must not be null.
        /// </summary>
        public CredentialException(
            Exception ex, 
            OlapCube cube
            ) : base(ex.Message)
        {
            this.Cube = cube;
        }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            // The credentials are cleared on a copy of the cube, so the live instance keeps them.
            OlapCube cube = this.Cube;
            // A null cube, or one without a server, is written as is because there are no
            // credentials on it to clear.
            if(cube != null && cube.Server != null) {
                cube = CopyCube(cube);
                cube.Server.Username = "";
                cube.Server.Password = "";
            }
            info.AddValue("Cube", cube);
        }
        public CredentialException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            Cube = (OlapCube)info.GetValue("Cube", typeof(OlapCube));
        }

        /// <summary>
        /// Makes a deep copy by a binary round trip through memory, so the copy gets its own
        /// OlapServer and clearing it leaves the shared server alone. Every object reachable from
        /// the cube, such as ValuePair values, must be serializable or Serialize throws.
        /// </summary>
        private static OlapCube CopyCube(OlapCube cube)
        {
            BinaryFormatter formatter = new BinaryFormatter();
            using (MemoryStream stream = new MemoryStream())
            {
                formatter.Serialize(stream, cube);
                stream.Position = 0;
                return (OlapCube)formatter.Deserialize(stream);
            }
        }
	}
    #endregion
}
