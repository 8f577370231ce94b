# Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): writes Interfaces.g.cs, the COM-style
# interface pair (IMxDrawX with the members, MxDrawX with [CoClass]) of every XClass, from the public
# members of the classes here and in MxDrawXLib/src. Run it again after adding members.
import re, glob, hashlib, os
here = os.path.dirname(os.path.abspath(__file__))
base = {'Entity': 'McDbObject', 'Curve': 'Entity', 'Text': 'Entity', 'MText': 'Entity', 'BlockReference': 'Entity',
        'Hatch': 'Entity', 'Dimension': 'Entity', 'Solid': 'Entity', 'PointEntity': 'Entity', 'CustomEntity': 'Entity',
        'SymbolTableRecord': 'McDbObject', 'SymbolTable': 'McDbObject', 'XRecord': 'McDbObject', 'Dictionary': 'McDbObject'}
for n in 'Line Circle Arc Ellipse Polyline'.split(): base[n] = 'Curve'
for n in 'Attribute AttributeDefinition'.split(): base[n] = 'Text'
for n in 'DimAligned DimRotated'.split(): base[n] = 'Dimension'
for n in 'LayerTableRecord LinetypeTableRecord TextStyleTableRecord DimStyleTableRecord BlockTableRecord'.split(): base[n] = 'SymbolTableRecord'
for n in 'LayerTable BlockTable LinetypeTable TextStyleTable DimStyleTable'.split(): base[n] = 'SymbolTable'
for n in 'LayerTableIterator BlockTableIterator BlockTableRecordIterator'.split(): base[n] = 'SymbolTableIterator'
iname = lambda n: 'IMxDrawObject' if n == 'McDbObject' else 'IMxDraw' + n
members = {}
files = sorted(glob.glob(os.path.join(here, '*.cs'))) + sorted(glob.glob(os.path.join(here, '../../MxDrawXLib/src/*.cs')))
for f in files:
    if f.endswith('Interfaces.g.cs'): continue
    lines = open(f, encoding='utf-8').read().split('\n'); depth = 0; cur = None; cdepth = 0
    for ln in lines:
        m = re.match(r'\s*public partial class MxDraw(\w+)Class\b', ln)
        if m and cur is None: cur = m.group(1); cdepth = depth; entered = False; members.setdefault(cur, [])
        elif cur and depth == cdepth + 1:
            s = ln.strip()
            if s.startswith('public ') and not re.match(r'public (override|static|partial|class|interface|enum|MxDraw\w+Class\()', s):
                s = s[len('public '):].replace('virtual ', '', 1)
                head = s.split('=>')[0].split('{')[0].strip()
                if head.endswith(')') or re.search(r'\w\s*\(', head.split(' ', 1)[1] if ' ' in head else head):
                    sig = s[:s.index(')', 0) + 1] if '=>' in s or '{' in s else s.rstrip(';')
                    # keep the full parameter list (balanced parentheses)
                    d = 0; end = 0
                    for i, ch in enumerate(s):
                        if ch == '(': d += 1
                        elif ch == ')':
                            d -= 1
                            if d == 0: end = i + 1; break
                    members[cur].append(s[:end] + ';')
                elif ' this[' in head:
                    members[cur].append('[System.Runtime.CompilerServices.IndexerName("ItemAt")] ' + head + ' { get; }')
                else:
                    name = head
                    acc = 'get; set;' if re.search(r'\bset\b', s) else 'get;'
                    members[cur].append(name + ' { ' + acc + ' }')
        depth += ln.count('{') - ln.count('}')
        if cur and depth > cdepth: entered = True
        if cur and (entered or '{' in ln) and depth <= cdepth: cur = None
out = ['// Stand-in for the MxDraw CAD control\'s COM library (MxDrawXLib): interfaces, written by gen_interfaces.py.',
       'using System;', 'using System.Runtime.InteropServices;', 'namespace MxDrawXLib', '{']
for n in sorted(members):
    g = hashlib.md5(n.encode()).hexdigest()
    guid = '%s-%s-%s-%s-%s' % (g[:8], g[8:12], g[12:16], g[16:20], g[20:32])
    b = base.get(n); ui = n.startswith('UiPr')
    out.append('    public partial interface %s%s' % (iname(n), (' : ' + iname(b)) if b else ''))
    out.append('    {'); out += ['        ' + m for m in dict.fromkeys(members[n])]; out.append('    }')
    out.append('    [ComImport, Guid("%s"), CoClass(typeof(MxDraw%sClass))]' % (guid, n))
    out.append('    public partial interface MxDraw%s : %s%s { }' % (n, iname(n), (', MxDraw' + b) if b else ''))
    if not ui: out.append('    public partial class MxDraw%sClass : %sMxDraw%s { }' % (n, ('MxDraw%sClass, ' % b) if b else '', n))
out.append('}')
open(os.path.join(here, 'Interfaces.g.cs'), 'w', encoding='utf-8').write('\n'.join(out) + '\n')
