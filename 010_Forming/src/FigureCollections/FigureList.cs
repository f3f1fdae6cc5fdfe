using Forming;
using System;
using System.Collections.Generic;

namespace FigureCollections{
	/// <summary>
	/// 图形集合
	/// </summary>
	internal class FigureList : FigureCollection {
		
		/// <summary>
		/// 图形列表
		/// </summary>
		List<Figure> figures;

		/// <summary>
		/// 添加图形
		/// </summary>
		public void Add(Figure figure) {
			figures.Add(figure);
		}

		/// <summary>
		/// 批量增加图形
		/// </summary>
		public void AddRange(IList<Figure> es) {
			figures.AddRange(es);
		}

		/// <summary>
		/// 移去图形
		/// </summary>
		public void Remove(Figure figure) {
			// Removes only the first matching entry. Add puts no limit on duplicates.
			figures.Remove(figure);
		}

		/// <summary>
		/// 清除所有图形
		/// </summary>
		public void Clear() {
			figures.Clear();
		}

		/// <summary>
		/// 遍历图形
		/// </summary>
		public void ForEach(Func<Figure, bool> f) {
			foreach(Figure e in figures) {
				// A callback that returns true stops the walk early.
				if (f(e)) break;
			}
		}

		/// <summary>
		/// 要素个数
		/// </summary>
		public int Count {
			get{ return figures.Count;}
		}

		/// <summary>
		/// 获取要素
		/// </summary>
		public Figure this[int index] {
			get { return figures[index]; }
		}

		/// <summary>
		/// 构造函数
		/// </summary>
		public FigureList() {
			figures = new List<Figure>();
		}
	}
}
