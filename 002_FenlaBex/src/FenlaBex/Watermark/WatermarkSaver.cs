/*
 * Runs a Watermarker over a list of image paths and saves each result in one of three ways: beside
 * the source with a suffix, over the source, or in a subfolder next to it. Each Save method stores
 * its mode and name in fields. Save then walks every file, asks the watermarker for a marked image
 * and writes it to the path that GetWatermarkedFileName derives from that mode.
 */
using System;
namespace FenlaBex.Watermark
{
	public class WatermarkSaver
	{
		private SaveModes _saveMode;
		private string _fileNameSuffix="_watermarked";
		
		private string _newFolderName="MarkedFile";

		private string[] _files;
		/// <summary>
		/// Read only through CurrentFile and reset by Reset; Save walks _files directly, so this
		/// index never advances.
		/// </summary>
		private int _fileIndex=0;
		
		private string CurrentFile
		{
			get
			{
				// For example, with three files any index outside 0 to 2 throws.
				if(_fileIndex<0 || _fileIndex>_files.GetUpperBound(0))
				{
					throw new ArgumentOutOfRangeException("当前操作的图片索引越界。");
				}
				return _files[_fileIndex];
			}
		}

		/// <summary>
		/// 要处理的文件集合
		/// </summary>
		public string[] Files
		{
			set
			{
				// Unlike the constructor, the setter rejects null or empty arrays and restarts the
				// index at the first file.
				if(value == null || value.Length == 0)
				{
					throw new ArgumentException("预处理的图片不能为空");
				}
				_files = value;
				Reset();
			}
			get{return _files;}
		}

		private Watermarker _watermarker=null;
		public Watermarker Watermarker
		{
			set{_watermarker = value;}
			get{return _watermarker;}
		}

		public WatermarkSaver(string[] files,Watermarker watermarker)
		{
			_files = files;
			_watermarker = watermarker;
		}

		public void Reset()
		{
			_fileIndex = 0;
		}

		private int Save()
		{
			int processed=0;
			System.Drawing.Image imgNew;
			// The count covers only saved images. A null from MarkIt, or any exception from naming
			// or saving, skips the file without logging.
			foreach(String file in _files)
			{
				imgNew = _watermarker.MarkIt(file);

				if(imgNew != null)
				{
					try
					{
						imgNew.Save(GetWatermarkedFileName(file));
						processed++;
					}
					catch
					{}
					finally
					{
						// In Cover mode the target is the source path itself; MarkIt(string) has
						// already disposed the file-loaded image before returning.
						imgNew.Dispose();
					}
				}
			}

			return processed;
		}

		/// <summary>
		/// 按后缀结尾处理
		/// </summary>
		/// <param name="suffix">要添加的后缀</param>
		/// <returns>处理的图片数量</returns>
		public int SaveByAddSuffix(string suffix)
		{
			_saveMode= SaveModes.AddSuffix;
			_fileNameSuffix = suffix;
			return Save();
		}

		/// <summary>
		/// 覆盖原图的处理方式
		/// </summary>
		/// <returns></returns>
		public int SaveByReplaceOrigin()
		{
			_saveMode= SaveModes.Cover;
			return Save();
		}

		/// <summary>
		/// 按目录的处理方式
		/// </summary>
		/// <param name="folder"></param>
		/// <returns></returns>
		public int SaveByAddNewFolder(string folder)
		{
            _saveMode = SaveModes.NewFolder;
			_newFolderName=folder;
			return Save();
		}
		
		/// <summary>
		/// 根据不同的保存方式得到相应图片路径
		/// </summary>
		/// <param name="sourceName"></param>
		/// <returns></returns>
		private string GetWatermarkedFileName(string sourceName)
		{
			if(_saveMode==SaveModes.AddSuffix)
			{
				// For example, with suffix "_wm", C:\a\pic.jpg becomes C:\a\pic_wm.jpg. A name
				// with no dot makes Substring throw, which Save's catch turns into a skipped file.
				int pos = sourceName.LastIndexOf(".");
				String ext = sourceName.Substring(pos);
				return sourceName.Substring(0,pos)+_fileNameSuffix+ext;
			}
			else if(_saveMode==SaveModes.NewFolder)
			{
				// For example, C:\a\pic.jpg becomes C:\a\MarkedFile\pic.jpg (/a/pic.jpg becomes
				// /a/MarkedFile/pic.jpg where the host's separator is /), and the folder is
				// created if missing. The path must contain a separator.
				int slash = sourceName.LastIndexOfAny(new char[]{'\\',System.IO.Path.DirectorySeparatorChar});
				String folder = sourceName.Substring(0, slash);
				string newDir = string.Format("{0}{1}{2}",folder,sourceName[slash],_newFolderName);
				if(!System.IO.Directory.Exists(newDir))
				{
					System.IO.Directory.CreateDirectory(newDir);
				}
				return newDir + sourceName.Substring(slash);
			}
			else
				return sourceName;
		}
	}//end class
}
