/*
 * Holds an OLAP cube and its dimensions, copies the whole cube by writing it to a memory stream
 * and reading it back, and finds dimensions by name.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using System.Collections;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Resources;


namespace Ixnetra.News.Olap.Helper
{
	[Serializable()]
	public class FullCube
	{
		public OlapCube OlapCube=null;
		public ArrayList Dimensions = new ArrayList();
		public FullCube()
		{
		}

		public FullCube Clone()
		{
			Ixnetra.News.Serializing.Serializator serializator = new Ixnetra.News.Serializing.Serializator();
			System.IO.MemoryStream stream = new System.IO.MemoryStream();
			serializator.Serialize(stream,this);
			// Rewind first, because writing left the position at the end of the data.
			stream.Seek(0,System.IO.SeekOrigin.Begin);
			FullCube clonedFullCube = (FullCube) serializator.Deserialize(stream);
			stream.Close();
			return clonedFullCube;
		}   

		public Dimension GetDimension(string DimensionName)
		{
			
			foreach(Dimension dim in this.Dimensions) 
			{
				if (dim.Name == DimensionName)
					return dim;
			}

			// Reached only when no name matches; otherwise the first match is returned.
			return null;
		}
	}
}
