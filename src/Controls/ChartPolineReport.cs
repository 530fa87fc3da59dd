/*
 * Draws a line chart as inline SVG inside a div, then an optional HTML legend. RenderContents
 * builds the whole SVG in one StringBuilder. It draws the plot frame, grid and axis ticks, the
 * optional limit lines and one polyline per series, then puts the over-limit points and
 * abrupt-change segments on top. Every position goes through X and Y, which map StartTime..EndTime
 * and Min..Top onto the fixed plot box. Point parses one row's time and value columns and drops
 * rows outside the time range.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Controls.Custom
{
	/// <summary>
	/// 折线图（内嵌 SVG）：横轴 StartTime..EndTime，纵轴 Min..Max。
	/// DataSource(measureid,colldatetime,n_num) 每个检测量一条折线，颜色按 DataName(measureid,measurename) 的顺序取 Color；
	/// Up/Down 为上下限线（0 为不画）；DataOut(measureid,colldatetime,n_num) 为超限点，
	/// DataBreak(measureid,collstarttime,n_startnum,collendtime,n_endnum) 为突变的起止点；ListView 时图下列出各检测量的名称和颜色。
	/// </summary>
	public class ChartPolineReport : WebControl
	{
		public double Max, Min, Up, Down;
		public DateTime StartTime, EndTime;
		public DataTable DataName, DataSource, DataOut, DataBreak;
		public bool ListView;
		public string[] Color = new string[]{"#000080"};

		/// <summary>
		/// The SVG is 760 by 320 with margins left 50, right 20, top 10 and bottom 30, so the plot
		/// area is 690 by 280.
		/// </summary>
		const int W=760, H=320, L=50, R=20, T=10, B=30;

		public ChartPolineReport() : base(HtmlTextWriterTag.Div)
		{
		}

		/// <summary>
		/// Linear time mapping: with StartTime 00:00, EndTime 24:00 and t 12:00 the result is
		/// 50+0.5*690=395. A zero or negative span puts every point on the left edge instead of
		/// dividing by zero.
		/// </summary>
		double X(DateTime t)
		{
			double span=(EndTime-StartTime).TotalSeconds;
			return L+(span<=0 ? 0 : (t-StartTime).TotalSeconds/span*(W-L-R));
		}

		// 纵轴上端：Max 不大于 Min 时取 Min+1
		double Top
		{
			get { return Max>Min ? Max : Min+1; }
		}

		/// <summary>
		/// SVG y grows downward, so Min maps to 290 and Top to 10. With Min 0, Max 100 and v 50 the
		/// result is 320-30-0.5*280=150.
		/// </summary>
		double Y(double v)
		{
			return H-B-(v-Min)/(Top-Min)*(H-T-B);
		}

		/// <summary>
		/// Invariant culture keeps a dot as the decimal separator in SVG attributes, and at most
		/// two decimals remain, so 395.456 becomes "395.46".
		/// </summary>
		static string N(double d)
		{
			return d.ToString("0.##",CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// time and num are column indexes. It returns false when either cell fails to parse or the
		/// time is outside StartTime..EndTime; the value itself is not range-checked.
		/// </summary>
		bool Point(DataRow row,int time,int num,out double x,out double y)
		{
			x=y=0;
			DateTime t;
			double v;
			if(!DateTime.TryParse(row[time].ToString(),out t) || !double.TryParse(row[num].ToString(),out v) || t<StartTime || t>EndTime)
				return false;
			x=X(t);
			y=Y(v);
			return true;
		}

		void Line(StringBuilder svg,double v,string color,string text)
		{
			// The limit line is dashed and spans the plot width; its label is right-aligned just
			// above it.
			svg.AppendFormat("<line x1='{0}' y1='{1}' x2='{2}' y2='{1}' stroke='{3}' stroke-dasharray='6,3'/>",L,N(Y(v)),W-R,color);
			svg.AppendFormat("<text x='{0}' y='{1}' fill='{2}' text-anchor='end'>{3} {4}</text>",W-R-2,N(Y(v)-2),color,text,N(v));
		}

		string SeriesColor(int i)
		{
			// Colours repeat by index: with three colours, series 4 takes Color[1].
			return Color==null || Color.Length==0 ? "#000080" : Color[i%Color.Length];
		}

		protected override void RenderContents(HtmlTextWriter writer)
		{
			StringBuilder svg=new StringBuilder();
			svg.AppendFormat("<svg xmlns='http://www.w3.org/2000/svg' width='{0}' height='{1}' font-size='11' font-family='sans-serif'>",W,H);
			svg.AppendFormat("<rect x='{0}' y='{1}' width='{2}' height='{3}' fill='#ffffff' stroke='#808080'/>",L,T,W-L-R,H-T-B);
			// 纵轴刻度：Min..Max 五等分
			for(int i=0;i<=5;i++)
			{
				double v=Min+(Top-Min)*i/5;
				svg.AppendFormat("<line x1='{0}' y1='{1}' x2='{2}' y2='{1}' stroke='#e0e0e0'/><text x='{3}' y='{4}' text-anchor='end'>{5}</text>",L,N(Y(v)),W-R,L-4,N(Y(v)+4),N(v));
			}
			// 横轴刻度：不超过 12 个
			double hours=(EndTime-StartTime).TotalHours;
			// The smallest step that gives at most 12 ticks is chosen. For 30 hours, 30/1 and 30/2
			// are too many, and 30/3=10 fits, so the step is 3. Past 2016 hours the step stays at
			// 168.
			int step=1;
			foreach(int s in new int[]{1,2,3,6,12,24,48,96,168})
			{
				step=s;
				if(hours/s<=12)
					break;
			}
			// Ticks start at StartTime truncated to the hour, and ticks before StartTime are
			// skipped. Steps under a day are labelled HH:mm, longer ones MM-dd.
			for(DateTime t=StartTime.Date.AddHours(StartTime.Hour);t<=EndTime;t=t.AddHours(step))
				if(t>=StartTime)
					svg.AppendFormat("<line x1='{0}' y1='{1}' x2='{0}' y2='{2}' stroke='#e0e0e0'/><text x='{0}' y='{3}' text-anchor='middle'>{4}</text>",N(X(t)),T,H-B,H-B+14,t.ToString(step<24 ? "HH:mm" : "MM-dd"));
			// 上下限
			if(Up!=0)
				Line(svg,Up,"#FF0000","上限");
			if(Down!=0)
				Line(svg,Down,"#0000FF","下限");
			// 折线：颜色按 DataName 的顺序
			ArrayList ids=new ArrayList();
			// DataName ids come first so that series colours follow its order. Ids found only in
			// DataSource are appended after them.
			if(DataName!=null)
				foreach(DataRow row in DataName.Rows)
					ids.Add(row[0].ToString());
			int points=0;
			if(DataSource!=null)
			{
				foreach(DataRow row in DataSource.Rows)
					if(!ids.Contains(row[0].ToString()))
						ids.Add(row[0].ToString());
				for(int i=0;i<ids.Count;i++)
				{
					StringBuilder line=new StringBuilder();
					double x,y;
					// Points join in table row order, not time order.
					foreach(DataRow row in DataSource.Rows)
						if(row[0].ToString()==(string)ids[i] && Point(row,1,2,out x,out y))
						{
							line.Append(N(x)).Append(',').Append(N(y)).Append(' ');
							points++;
						}
					if(line.Length>0)
						svg.AppendFormat("<polyline class='series' fill='none' stroke='{0}' points='{1}'/>",SeriesColor(i),line.ToString().Trim());
				}
			}
			// points counts only plotted points, so rows that all fall outside the time range also
			// produce the no-data text.
			if(points==0)
				svg.AppendFormat("<text x='{0}' y='{1}' text-anchor='middle' fill='#808080'>无数据</text>",(W+L-R)/2,(H-B+T)/2);
			// 超限点
			if(DataOut!=null)
				foreach(DataRow row in DataOut.Rows)
				{
					double x,y;
					if(Point(row,1,2,out x,out y))
						svg.AppendFormat("<circle class='out' cx='{0}' cy='{1}' r='3' fill='#FF0000'><title>超限 {2} {3}</title></circle>",N(x),N(y),HttpUtility.HtmlEncode(row[1].ToString()),HttpUtility.HtmlEncode(row[2].ToString()));
				}
			// 突变：起点到终点
			if(DataBreak!=null)
				foreach(DataRow row in DataBreak.Rows)
				{
					double x1,y1,x2,y2;
					// A change segment is drawn only when both its start and end points parse and
					// lie in range.
					if(Point(row,1,2,out x1,out y1) && Point(row,3,4,out x2,out y2))
						svg.AppendFormat("<g class='break' stroke='#FF8C00' fill='#FF8C00'><line x1='{0}' y1='{1}' x2='{2}' y2='{3}' stroke-width='2'/><rect x='{4}' y='{5}' width='5' height='5'/><rect x='{6}' y='{7}' width='5' height='5'/><title>突变 {8} {9} -- {10} {11}</title></g>",
							N(x1),N(y1),N(x2),N(y2),N(x1-2.5),N(y1-2.5),N(x2-2.5),N(y2-2.5),HttpUtility.HtmlEncode(row[1].ToString()),HttpUtility.HtmlEncode(row[2].ToString()),HttpUtility.HtmlEncode(row[3].ToString()),HttpUtility.HtmlEncode(row[4].ToString()));
				}
			svg.Append("</svg>");
			writer.Write(svg.ToString());
			// 图例
			if(ListView && DataName!=null)
			{
				writer.Write("<div style='font-size:9pt'>");
				// Legend entries use the DataName row index, which matches the series colour index
				// because DataName ids lead the ids list.
				for(int i=0;i<DataName.Rows.Count;i++)
					writer.Write("<span style='margin-right:12px'><span style='color:"+SeriesColor(i)+"'>&#9472;&#9472;</span> "+HttpUtility.HtmlEncode(DataName.Rows[i][1].ToString())+"</span>");
				writer.Write("<span style='color:#FF0000'>&#9679; 超限</span> <span style='color:#FF8C00'>&#9632; 突变</span></div>");
			}
		}
	}
}
