using System.IO;

namespace PRINETOR.Core
{
    public static class FileInfoExtension
    {
        /// <summary>
        /// Trả về tên file với đuôi có chỉ số (x) mới nếu file trong thư mục cũ đã tồn tại.
        /// </summary>
        public static string GetIndexedFileName(this FileInfo file, string filePath)
        {
            var currentName = file.Name;
            int fileCounter = 0;
            // filePath is joined as-is, so it must end with a directory separator. If "a.txt" and
            // "a(1).txt" exist, the result is "a(2).txt". Only the name is returned.
            while (File.Exists(filePath + currentName))
            {
                fileCounter++;
                currentName = Path.GetFileNameWithoutExtension(file.Name) + string.Format("({0})", fileCounter) + file.Extension;
            }

            return currentName;
        }
    }
}
