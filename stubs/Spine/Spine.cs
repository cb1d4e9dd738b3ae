// Stand-in: a small working replacement, written from the editor's calls, of the Spine runtime's
// members that the editor uses. It reads atlases and skeleton JSON (bones, slots and the default
// skin's region attachments), poses bones and measures bounds; SkeletonRenderer draws nothing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.Json;

using Microsoft.Xna.Framework.Graphics;

namespace Spine
{
	/// <summary>
	/// Loads an atlas page's image for Atlas.
	/// </summary>
	public interface TextureLoader
	{
		void Load(AtlasPage page, string path);
	}

	public class AtlasPage
	{
		public object RendererObject;
	}

	public class AtlasRegion
	{
		public string Name;
	}

	/// <summary>
	/// An atlas text: a page's image name, then its lines "key: values", then each region's name
	/// with its indented lines; a blank line starts a new page. Only the names are read.
	/// </summary>
	public class Atlas
	{
		private List<AtlasRegion> regions = new List<AtlasRegion>();

		public Atlas(string path, TextureLoader textureLoader)
		{
			AtlasPage page = null;
			foreach (string line in File.ReadAllLines(path))
			{
				string text = line.Trim();
				int colon = text.IndexOf(':');
				if (text.Length == 0)
				{
					page = null;
				}
				else if (colon < 0 && page == null)
				{
					page = new AtlasPage();
					textureLoader.Load(page, Path.Combine(Path.GetDirectoryName(path), text));
				}
				else if (colon < 0)
				{
					regions.Add(new AtlasRegion { Name = text });
				}
			}
		}

		/// <summary>
		/// The region of that name, or null.
		/// </summary>
		public AtlasRegion FindRegion(string name)
		{
			return regions.Find(r => r.Name == name);
		}
	}

	/// <summary>
	/// Loads atlas pages as Texture2D.
	/// </summary>
	public class XnaTextureLoader : TextureLoader
	{
		private GraphicsDevice device;

		public XnaTextureLoader(GraphicsDevice device, bool loadMultipleBlendModes, string textureSuffix)
		{
			this.device = device;
		}

		public void Load(AtlasPage page, string path)
		{
			using (Stream stream = File.OpenRead(path))
			{
				page.RendererObject = Texture2D.FromStream(device, stream);
			}
		}
	}

	public class BoneData
	{
		public string Name;

		public BoneData Parent;

		public float X;

		public float Y;

		public float Rotation;

		public float ScaleX;

		public float ScaleY;
	}

	/// <summary>
	/// A rectangle of an atlas region, placed in its bone's space: centred on X, Y, turned by
	/// Rotation degrees, scaled.
	/// </summary>
	public class RegionAttachment
	{
		public float X;

		public float Y;

		public float Rotation;

		public float ScaleX;

		public float ScaleY;

		public float Width;

		public float Height;
	}

	public class SlotData
	{
		public string Name;

		public BoneData Bone;

		/// <summary>
		/// The slot's attachment in the default skin at setup, or null.
		/// </summary>
		public RegionAttachment Attachment;
	}

	public class SkeletonData
	{
		public List<BoneData> Bones = new List<BoneData>();

		public List<SlotData> Slots = new List<SlotData>();
	}

	/// <summary>
	/// Reads skeleton JSON: its bones (parents listed before children), slots and the default
	/// skin's region attachments. Lengths are multiplied by Scale.
	/// </summary>
	public class SkeletonJson
	{
		private Atlas[] atlases;

		public float Scale
		{
			get;
			set;
		}

		public SkeletonJson(params Atlas[] atlasArray)
		{
			atlases = atlasArray;
			Scale = 1f;
		}

		/// <summary>
		/// Every attachment of the default skin must find its region (its "path", else its name)
		/// in one of the atlases.
		/// </summary>
		public SkeletonData ReadSkeletonData(string path)
		{
			SkeletonData data = new SkeletonData();
			using (JsonDocument document = JsonDocument.Parse(File.ReadAllText(path)))
			{
				JsonElement root = document.RootElement;
				foreach (JsonElement bone in root.GetProperty("bones").EnumerateArray())
				{
					string parent = GetString(bone, "parent", null);
					data.Bones.Add(new BoneData
					{
						Name = GetString(bone, "name", null),
						Parent = data.Bones.Find(b => b.Name == parent),
						X = GetFloat(bone, "x", 0f) * Scale,
						Y = GetFloat(bone, "y", 0f) * Scale,
						Rotation = GetFloat(bone, "rotation", 0f),
						ScaleX = GetFloat(bone, "scaleX", 1f),
						ScaleY = GetFloat(bone, "scaleY", 1f)
					});
				}
				Dictionary<string, string> setup = new Dictionary<string, string>();
				foreach (JsonElement slot in root.GetProperty("slots").EnumerateArray())
				{
					string bone = GetString(slot, "bone", null);
					data.Slots.Add(new SlotData { Name = GetString(slot, "name", null), Bone = data.Bones.Find(b => b.Name == bone) });
					setup[data.Slots[data.Slots.Count - 1].Name] = GetString(slot, "attachment", null);
				}
				foreach (JsonElement skin in root.GetProperty("skins").EnumerateArray())
				{
					if (GetString(skin, "name", null) != "default")
					{
						continue;
					}
					foreach (JsonProperty slot in skin.GetProperty("attachments").EnumerateObject())
					{
						foreach (JsonProperty attachment in slot.Value.EnumerateObject())
						{
							RegionAttachment region = ReadAttachment(attachment.Name, attachment.Value);
							if (setup[slot.Name] == attachment.Name)
							{
								data.Slots.Find(s => s.Name == slot.Name).Attachment = region;
							}
						}
					}
				}
			}
			return data;
		}

		private RegionAttachment ReadAttachment(string name, JsonElement map)
		{
			string path = GetString(map, "path", name);
			AtlasRegion region = null;
			foreach (Atlas atlas in atlases)
			{
				region = region ?? atlas.FindRegion(path);
			}
			if (region == null)
			{
				throw new ArgumentException("Region not found in atlas: " + path);
			}
			return new RegionAttachment
			{
				X = GetFloat(map, "x", 0f) * Scale,
				Y = GetFloat(map, "y", 0f) * Scale,
				Rotation = GetFloat(map, "rotation", 0f),
				ScaleX = GetFloat(map, "scaleX", 1f),
				ScaleY = GetFloat(map, "scaleY", 1f),
				Width = GetFloat(map, "width", 32f) * Scale,
				Height = GetFloat(map, "height", 32f) * Scale
			};
		}

		private static string GetString(JsonElement map, string name, string defaultValue)
		{
			JsonElement value;
			return map.TryGetProperty(name, out value) ? value.GetString() : defaultValue;
		}

		private static float GetFloat(JsonElement map, string name, float defaultValue)
		{
			JsonElement value;
			return map.TryGetProperty(name, out value) ? value.GetSingle() : defaultValue;
		}
	}

	/// <summary>
	/// A bone's world transform: world = (A * x + B * y + WorldX, C * x + D * y + WorldY).
	/// </summary>
	public class Bone
	{
		public BoneData Data;

		public float A;

		public float B;

		public float C;

		public float D;

		public float WorldX;

		public float WorldY;
	}

	public class SkeletonClipping
	{
	}

	public class Skeleton
	{
		public enum Physics
		{
			None
		}

		private SkeletonData data;

		private List<Bone> bones = new List<Bone>();

		public float X
		{
			get;
			set;
		}

		public float Y
		{
			get;
			set;
		}

		public Skeleton(SkeletonData data)
		{
			this.data = data;
			foreach (BoneData boneData in data.Bones)
			{
				bones.Add(new Bone { Data = boneData });
			}
		}

		/// <summary>
		/// Poses each bone from its parent's world transform; the root is placed at X, Y.
		/// </summary>
		public void UpdateWorldTransform(Physics physics)
		{
			foreach (Bone bone in bones)
			{
				BoneData local = bone.Data;
				double radians = local.Rotation * Math.PI / 180.0;
				float la = (float) Math.Cos(radians) * local.ScaleX;
				float lb = (float) -Math.Sin(radians) * local.ScaleY;
				float lc = (float) Math.Sin(radians) * local.ScaleX;
				float ld = (float) Math.Cos(radians) * local.ScaleY;
				Bone parent = bones.Find(b => b.Data == local.Parent);
				if (parent == null)
				{
					parent = new Bone { A = 1f, D = 1f, WorldX = X, WorldY = Y };
				}
				bone.A = parent.A * la + parent.B * lc;
				bone.B = parent.A * lb + parent.B * ld;
				bone.C = parent.C * la + parent.D * lc;
				bone.D = parent.C * lb + parent.D * ld;
				bone.WorldX = parent.A * local.X + parent.B * local.Y + parent.WorldX;
				bone.WorldY = parent.C * local.X + parent.D * local.Y + parent.WorldY;
			}
		}

		/// <summary>
		/// The world box around the corners of every slot's attachment, as posed by the last
		/// UpdateWorldTransform; vertexBuffer holds the last corners read.
		/// </summary>
		public void GetBounds(out float x, out float y, out float width, out float height, ref float[] vertexBuffer, SkeletonClipping clipper)
		{
			float minX = float.MaxValue, minY = float.MaxValue, maxX = float.MinValue, maxY = float.MinValue;
			vertexBuffer = vertexBuffer ?? new float[8];
			foreach (SlotData slot in data.Slots)
			{
				RegionAttachment region = slot.Attachment;
				if (region == null)
				{
					continue;
				}
				Bone bone = bones.Find(b => b.Data == slot.Bone);
				double radians = region.Rotation * Math.PI / 180.0;
				float cos = (float) Math.Cos(radians), sin = (float) Math.Sin(radians);
				for (int corner = 0; corner < 4; corner += 1)
				{
					float cornerX = (corner % 3 == 0 ? -0.5f : 0.5f) * region.Width * region.ScaleX;
					float cornerY = (corner < 2 ? -0.5f : 0.5f) * region.Height * region.ScaleY;
					float localX = cos * cornerX - sin * cornerY + region.X;
					float localY = sin * cornerX + cos * cornerY + region.Y;
					vertexBuffer[corner * 2] = bone.A * localX + bone.B * localY + bone.WorldX;
					vertexBuffer[corner * 2 + 1] = bone.C * localX + bone.D * localY + bone.WorldY;
					minX = Math.Min(minX, vertexBuffer[corner * 2]);
					minY = Math.Min(minY, vertexBuffer[corner * 2 + 1]);
					maxX = Math.Max(maxX, vertexBuffer[corner * 2]);
					maxY = Math.Max(maxY, vertexBuffer[corner * 2 + 1]);
				}
			}
			x = minX;
			y = minY;
			width = maxX - minX;
			height = maxY - minY;
		}
	}

	/// <summary>
	/// Plain stand-in for Spine's renderer: it keeps its settings and draws nothing.
	/// </summary>
	public class SkeletonRenderer
	{
		public bool PremultipliedAlpha
		{
			get;
			set;
		}

		public Effect Effect
		{
			get;
			set;
		}

		public SkeletonRenderer(GraphicsDevice device)
		{
		}

		public void Begin()
		{
		}

		public void Draw(Skeleton skeleton)
		{
		}

		public void End()
		{
		}
	}
}
