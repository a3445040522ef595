#!/usr/bin/env python3
"""Stand-in for the Telrolin partner API server, for running the library's examples and tests here.

The real service cannot be reached from this machine. This one process, bound to 127.0.0.1,
serves the XML-RPC endpoint (/Xmlrpc/rpc), the REST paths (/Rest/1/<group>/<method>, compact
JSON) and the comp images it hands out (/comps/<id>.png), computing every answer from its own
small catalogue (telrolin_data.json beside it) and from the calls made: sessions, user
galleries and their order live in memory until the process ends.

    python3 stubs/telrolin_server.py --port 8765
"""
import argparse
import base64
import datetime
import itertools
import json
import os
import threading
import uuid
import xmlrpc.client
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qsl, urlsplit
from xmlrpc.server import SimpleXMLRPCDispatcher

HERE = os.path.dirname(os.path.abspath(__file__))
DATA = json.load(open(os.path.join(HERE, 'telrolin_data.json'), encoding='utf-8'))
TODAY = datetime.date.today()
LOCK = threading.Lock()
SESSIONS = {}  # session id -> user
GALLERY_NUMBERS = itertools.count(100)
MEDIA = {m['id']: m for m in DATA['media']}
GALLERIES = {g['id']: g for g in DATA['galleries']}
USERS = DATA['users']
for user in USERS:
    user['galleries'] = [dict(g) for g in user['galleries']]
TYPES = {1: 'photo', 2: 'illustration', 3: 'vector', 4: 'video'}
AGES = {'1w': 7, '1m': 31, '6m': 183, '1y': 366, '2y': 731}
SERIES = ['member_viewed_photos', 'member_downloaded_photos', 'member_bought_photos', 'member_earned_credits']
PERIODS = {'today': (0, 0), 'yesterday': (1, 1), 'one_day': (1, 0), 'two_days': (2, 0),
           'three_days': (3, 0), 'one_week': (7, 0), 'one_month': (31, 0)}
MONTHS = ['January', 'February', 'March', 'April', 'May', 'June', 'July', 'August', 'September',
          'October', 'November', 'December']
MESSAGES = {'2': 'Failed to parse request', '10': 'Missing API Key', '11': 'Invalid API Key',
            '020': 'Missing Session Token', '021': 'Invalid Session Token', '31': 'Invalid Method',
            '100': 'Missing Media ID', '101': 'Invalid Media ID', '2001': 'Invalid Language ID',
            '2101': 'Invalid Thumbnail Size', '301': 'Invalid Category ID', '5001': 'Invalid Tag Type',
            '601': 'Invalid Color ID', '4002': 'Bad Login or Password', '2401': 'Invalid Gallery ID',
            '2301': 'Invalid Gallery Name', '2402': 'Unknown media ID'}
COMP = base64.b64decode('iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg==')


class ApiError(Exception):
    """An error of the service, by its code (the codes of the library's TelrolinErrorMessages)."""

    def __init__(self, code):
        super().__init__(code)
        self.code = code


def check_key(key):
    if not key:
        raise ApiError('10')
    if key not in DATA['api_keys']:
        raise ApiError('11')


def language(value):
    lang = as_int(value, '2001')
    if lang not in [l[0] for l in DATA['languages']]:
        raise ApiError('2001')
    return lang


def as_int(value, code):
    try:
        return int(value)
    except (TypeError, ValueError):
        raise ApiError(code)


def size(value, allowed=(30, 110, 400)):
    value = as_int(value, '2101')
    if value not in allowed:
        raise ApiError('2101')
    return value


def session(sid):
    if not sid:
        raise ApiError('020')
    with LOCK:
        if sid not in SESSIONS:
            raise ApiError('021')
        return SESSIONS[sid]


def media(value):
    mid = as_int(value, '101')
    if mid not in MEDIA:
        raise ApiError('101')
    return MEDIA[mid]


def created(m):
    day = TODAY - datetime.timedelta(days=m['age_days'])
    return datetime.datetime.combine(day, datetime.time.fromisoformat(m['creation_time']))


# ----------------------------------------------------------------------------------------------
# The catalogue, in plain Python structures; the two protocols below shape them for the wire.

def category(tree, cid, lang):
    row = next((c for c in DATA[tree] if c[0] == cid), None)
    if row is None:
        raise ApiError('301')
    subs = sum(1 for c in DATA[tree] if c[1] == cid)
    return {'id': row[0], 'name': row[1 + lang], 'nb_sub_categories': subs}


def categories(tree, lang, parent):
    lang = language(lang)
    parent = as_int(parent or 0, '301')
    if parent and not any(c[0] == parent for c in DATA[tree]):
        raise ApiError('301')
    return {'c%d' % c[0]: category(tree, c[0], lang) for c in DATA[tree] if c[1] == parent}


def hierarchy(tree, cid, lang):
    chain = []
    while cid:
        chain.insert(0, category(tree, cid, lang))
        cid = next(c[1] for c in DATA[tree] if c[0] == cid)
    return chain


def tags(lang, tag_type):
    lang = language(lang)
    if tag_type not in ('USE', 'SEARCH'):
        raise ApiError('5001')
    rows = sorted((t for t in DATA['tags'] if t[3] == tag_type), key=lambda t: -t[2])
    return [{'name': t[2 - lang], 'popularity': t[2]} for t in rows]


def colors(parent):
    parent = as_int(parent or 0, '601')
    if parent and not any(c[0] == parent for c in DATA['colors']):
        raise ApiError('601')
    return {'color%d' % c[0]: {'id': c[0], 'name': c[2]} for c in DATA['colors'] if c[1] == parent}


def get_data():
    return {'nb_media': len(MEDIA), 'languages': {
        'lang%d' % l[0]: {'id': l[0], 'name': l[1]} for l in DATA['languages']}}


def countries(lang):
    lang = language(lang)
    return [{'id': c[0], 'name': c[lang]} for c in DATA['countries']]


def gallery(g, lang, thumb_size, base):
    """A public gallery, or a user gallery (whose name is one string)."""
    name = g['name'] if isinstance(g['name'], str) else g['name'][str(lang)]
    out = {'id': g['id'], 'name': name, 'nb_media': len(g['media']), 'state': g.get('state', 0)}
    if g['media']:
        first = g['media'][0]
        out.update({'thumbnail_url': thumb_url(base, first, thumb_size),
                    'thumbnail_html_tag': thumb_tag(base, first, thumb_size),
                    'thumbnail_width': thumb_size, 'thumbnail_height': thumb_size * 3 // 4})
    return out


def thumb_url(base, mid, px):
    return '%s/thumbs/%d_%d.png' % (base, mid, px)


def thumb_tag(base, mid, px):
    return '<img src="%s" width="%d" />' % (thumb_url(base, mid, px), px)


def media_data(m, lang, thumb_size, base, rest):
    """Every column of a media, in the language and thumbnail size asked for."""
    lang_key = str(lang)
    out = {'id': m['id'], 'title': m['title'][lang_key], 'creator_id': m['creator_id'],
           'creator_name': m['creator_name'], 'media_type_id': m['media_type_id'],
           'nb_views': m['views'], 'nb_downloads': m['downloads'],
           'affiliation_link': '%s/media/%d' % (base, m['id']),
           'keywords': [{'name': k} for k in m['keywords'][lang_key]],
           'cat1': category('categories1', m['cat1'], lang), 'cat2': category('categories2', m['cat2'], lang),
           'cat1_hierarchy': hierarchy('categories1', m['cat1'], lang),
           'cat2_hierarchy': hierarchy('categories2', m['cat2'], lang),
           'licenses': [{'name': n, 'price': p} for n, p in m['licenses']],
           'available_for_subscription': m['available_for_subscription'],
           'thumbnail_url': thumb_url(base, m['id'], thumb_size),
           'thumbnail_html_tag': thumb_tag(base, m['id'], thumb_size),
           'thumbnail_width': thumb_size, 'thumbnail_height': thumb_size * m['height'] // m['width']}
    for px in (30, 110, 400):
        out.update({'thumbnail_%d_url' % px: thumb_url(base, m['id'], px),
                    'thumbnail_%d_html_tag' % px: thumb_tag(base, m['id'], px),
                    'thumbnail_%d_width' % px: px, 'thumbnail_%d_height' % px: px * m['height'] // m['width']})
    details = {}
    for name, _ in m['licenses']:
        scale = {'XS': 0.125, 'S': 0.25, 'M': 0.5}.get(name, 1)
        w, h = int(m['width'] * scale), int(m['height'] * scale)
        dpi = 72 if scale < 1 else 300
        details[name] = {'width': w, 'height': h, 'dpi': dpi, 'ratio': round(m['width'] / m['height'], 3),
                         'phrase': '%d x %d px' % (w, h), 'display_abbr': name}
        if rest:
            details[name].update({'width': str(w), 'height': str(h), 'ratio': str(details[name]['ratio']),
                                  'dimensions': '%dx%d' % (w, h), 'dimensions_local': '%d x %d' % (w, h)})
    out['licenses_details'] = details
    stamp = created(m)
    if rest:
        country = next(c for c in DATA['countries'] if c[0] == m['country_id'])
        out.update({'creation_date': '%d-%d-%s' % (stamp.year, stamp.month, stamp.strftime('%d %H:%M:%S')),
                    'country_id': country[0], 'country_name': country[lang], 'width': m['width'],
                    'height': m['height'], 'has_releases': m['has_releases']})
    else:
        out['creation_date'] = stamp.strftime('%Y-%m-%d %H:%M:%S')
    return out


def search(params, flt, base, rest, columns=None):
    """Search the catalogue: the filters, the order, offset and limit; nb_results counts all hits."""
    lang = language(params.get('language_id', 0))
    thumb_size = size(params.get('thumbnail_size') or 110)
    hits = list(MEDIA.values())
    words = (params.get('words') or '').lower().split()
    for word in words:
        hits = [m for m in hits if word in m['title'][str(lang)].lower()
                or any(word in k.lower() for k in m['keywords'][str(lang)])]
    for key, field in (('creator_id', 'creator_id'), ('country_id', 'country_id'), ('media_id', 'id')):
        if params.get(key) not in (None, '', 0):
            hits = [m for m in hits if m[field] == as_int(params[key], '2')]
    for key, tree, field in (('cat1_id', 'categories1', 'cat1'), ('cat2_id', 'categories2', 'cat2')):
        if params.get(key) not in (None, '', 0):
            cid = as_int(params[key], '301')
            hits = [m for m in hits if cid in [c['id'] for c in hierarchy(tree, m[field], lang)]]
    if params.get('gallery_id'):
        if params['gallery_id'] not in GALLERIES:
            raise ApiError('2401')
        hits = [m for m in hits if m['id'] in GALLERIES[params['gallery_id']]['media']]
    if params.get('color_name'):
        hits = [m for m in hits if params['color_name'].lower() in m['colors']]
    types = [t for t, name in TYPES.items() if str(flt.get('content_type:' + name, '0')) == '1']
    if types and str(flt.get('content_type:all', '0')) != '1':
        hits = [m for m in hits if m['media_type_id'] in types]
    if str(flt.get('offensive:2', '0')) != '1':
        hits = [m for m in hits if not m['offensive']]
    for key, field in (('isolated :on', 'isolated'), ('isolated:on', 'isolated'), ('panoramic:on', 'panoramic')):
        if str(flt.get(key, '0')) == '1':
            hits = [m for m in hits if m[field]]
    licences = [k.split('_', 1)[1][:-3] for k, v in flt.items()
                if k.startswith(('license_', 'licence_')) and k.endswith(':on') and str(v) == '1']
    if licences:
        hits = [m for m in hits if any(n in licences for n, _ in m['licenses'])]
    orientation = flt.get('orientation') or 'all'
    if orientation in ('horizontal', 'vertical'):
        hits = [m for m in hits if (m['width'] >= m['height']) == (orientation == 'horizontal')]
    if flt.get('age') in AGES:
        hits = [m for m in hits if m['age_days'] <= AGES[flt['age']]]
    order = params.get('order') or ('creation' if rest else 'relevance')
    keys = {'relevance': lambda m: -sum(w in ' '.join(m['keywords'][str(lang)]).lower() for w in words) - m['views'] / 1e6,
            'price_1': lambda m: m['licenses'][0][1], 'creation': lambda m: m['age_days'],
            'nb_views': lambda m: -m['views'], 'nb_downloads': lambda m: -m['downloads']}
    if order not in keys:
        raise ApiError('2')
    hits.sort(key=keys[order])
    offset, limit = as_int(params.get('offset') or 0, '2'), as_int(params.get('limit') or 32, '2')
    result = {'nb_results': len(hits)}
    for m in hits[offset:offset + limit]:
        data = media_data(m, lang, thumb_size, base, rest)
        if columns:
            data = {k: v for k, v in data.items() if k in columns or k == 'id'
                    or (k == 'licenses_details' and 'licenses' in columns)}
        result['media%d' % m['id']] = data
    return result


def media_galleries(mid, lang, thumb_size, base):
    m, lang = media(mid), language(lang)
    return [gallery(g, lang, size(thumb_size), base) for g in DATA['galleries'] if m['id'] in g['media']]


def media_comp(mid, base):
    m = media(mid)
    return {'url': '%s/comps/%d.png' % (base, m['id']), 'width': min(m['width'], 500),
            'height': min(m['width'], 500) * m['height'] // m['width']}


def login(name, password):
    user = next((u for u in USERS if u['login'] == name and u['pass'] == password), None)
    if user is None:
        raise ApiError('4002')
    sid = uuid.uuid4().hex
    with LOCK:
        SESSIONS[sid] = user
    return sid


def logout(sid):
    session(sid)
    with LOCK:
        del SESSIONS[sid]


def user_data(user):
    lang = next(l for l in DATA['languages'] if l[0] == user['language_id'])
    return {'id': user['id'], 'firstname': user['firstname'], 'lastname': user['lastname'],
            'preferred_video_format': user['preferred_video_format'], 'nb_credits': float(user['credits']),
            'nb_credits_localized': '%.2f' % user['credits'], 'credit_value': float(user['credit_value']),
            'language_id': lang[0], 'language_name': lang[1], 'has_subscription': user['has_subscription'],
            'currency_name': user['currency_name'], 'currency_symbol': user['currency_symbol']}


def user_stats(user):
    return {'nb_media_uploaded': len(user['uploaded']), 'nb_media_accepted': len(user['accepted']),
            'nb_media_purchased': len(user['purchased']), 'nb_media_sold': sum(n for _, n in user['sales']),
            'ranking_absolute': user['ranking_absolute'], 'ranking_relative': user['ranking_relative']}


def user_gallery(user, gid):
    """The user's gallery by id; no id (or "") is the root gallery."""
    if not gid:
        return {'id': '', 'name': '', 'media': user['root']}
    gallery_row = next((g for g in user['galleries'] if g['id'] == gid), None)
    if gallery_row is None:
        raise ApiError('2401')
    return gallery_row


def user_gallery_medias(user, page, per_page, thumb_size, gid, base, rest):
    page, per_page = max(as_int(page or 1, '2'), 1), as_int(per_page or 32, '2')
    ids = user_gallery(user, gid)['media']
    lang = user['language_id']
    result = {'nb_results': len(ids)}
    for mid in ids[(page - 1) * per_page:page * per_page]:
        result['media%d' % mid] = media_data(MEDIA[mid], lang, size(thumb_size or 110), base, rest)
    return result


def create_gallery(user, name):
    if not name or not name.strip():
        raise ApiError('2301')
    with LOCK:
        gid = 'u%d-%d' % (user['id'], next(GALLERY_NUMBERS))
        user['galleries'].append({'id': gid, 'name': name, 'media': []})
    return gid


def delete_gallery(user, gid):
    with LOCK:
        user['galleries'].remove(user_gallery(user, gid or '-'))


def change_gallery(user, action, content_id, gid):
    m = media(content_id)
    with LOCK:
        ids = user_gallery(user, gid)['media']
        if action == 'add':
            if m['id'] not in ids:
                ids.append(m['id'])
            return
        if m['id'] not in ids:
            raise ApiError('2402')
        i = ids.index(m['id'])
        ids.remove(m['id'])
        if action == 'up':
            ids.insert(max(i - 1, 0), m['id'])
        elif action == 'down':
            ids.insert(i + 1, m['id'])
        elif action == 'top':
            ids.insert(0, m['id'])


def advanced_stats(user, stat_type, time_range, period, start=None, end=None):
    """Sums of the user's dated events per day, week, month, quarter or year, over the period or dates."""
    if stat_type != 'all' and stat_type not in SERIES:
        raise ApiError('2')
    keys = {'day': lambda d: '%d-%d-%d' % (d.year, d.month, d.day),
            'week': lambda d: '%d-%d' % d.isocalendar()[:2],
            'month': lambda d: '%s %d' % (MONTHS[d.month - 1], d.year),
            'quarter': lambda d: '%d-%d' % (d.year, (d.month - 1) // 3 + 1),
            'year': lambda d: '%d' % d.year}
    if time_range not in keys:
        raise ApiError('2')
    try:
        if start or end:
            first, last = datetime.date.fromisoformat(start), datetime.date.fromisoformat(end)
        elif period in PERIODS:
            first, last = (TODAY - datetime.timedelta(days=n) for n in PERIODS[period])
        elif period in ('all', '', None):
            first, last = datetime.date.min, TODAY
        else:
            raise ValueError(period)
    except (TypeError, ValueError):
        raise ApiError('2')
    series = {name: {} for name in SERIES}
    for days_ago, name, value in user['events']:
        day = TODAY - datetime.timedelta(days=days_ago)
        if first <= day <= last:
            key = keys[time_range](day)
            series[name][key] = series[name].get(key, 0) + value
    if stat_type == 'all':
        return series
    return series[stat_type]


# ----------------------------------------------------------------------------------------------
# XML-RPC: the api_key struct first, then the parameters; errors are faults with numeric codes.

def xmlrpc_methods(base):
    def guarded(fn):
        def call(auth, *args):
            check_key((auth or {}).get('api_key'))
            return fn(*args)
        return call

    def with_session(fn):
        return guarded(lambda sid, *args: fn(session(sid), *args))

    def ok(key, value='SUCCESS'):
        return {key: value}

    return {
        'xmlrpc.test': guarded(lambda: ok('test')),
        'xmlrpc.getData': guarded(get_data),
        'xmlrpc.getCategories1': guarded(lambda lang, parent: categories('categories1', lang, parent)),
        'xmlrpc.getCategories2': guarded(lambda lang, parent: categories('categories2', lang, parent)),
        'xmlrpc.getTags': guarded(tags),
        'xmlrpc.getGalleries': guarded(lambda lang: [gallery(g, language(lang), 110, base) for g in DATA['galleries']]),
        'xmlrpc.getColors': guarded(lambda parent: {'colors': colors(parent)}),
        'xmlrpc.getCountries': guarded(countries),
        'xmlrpc.getSearchResults': guarded(lambda req, columns=None: search(req, req.get('filters') or {}, base, False, columns)),
        'xmlrpc.getMediaData': guarded(lambda mid, px, lang: media_data(media(mid), language(lang), size(px), base, False)),
        'xmlrpc.getMediaGalleries': guarded(lambda mid, lang, px: media_galleries(mid, lang, px, base)),
        'xmlrpc.getMediaComp': guarded(lambda mid: media_comp(mid, base)),
        'xmlrpc.loginUser': guarded(lambda name, password: {'session_id': login(name, password)}),
        'xmlrpc.logoutUser': guarded(lambda sid: (logout(sid), ok('logout', 'success'))[1]),
        'xmlrpc.getUserData': with_session(user_data),
        'xmlrpc.getUserStats': with_session(user_stats),
        'xmlrpc.getUserGalleries': with_session(lambda user: [gallery(g, 0, 110, base) for g in user['galleries']]),
        'xmlrpc.getUserGalleryMedias': with_session(lambda user, page, per_page, px, gid, detail:
                                                    user_gallery_medias(user, page, per_page, px, gid, base, False)),
        'xmlrpc.createUserGallery': with_session(lambda user, name: {'id': create_gallery(user, name)}),
        'xmlrpc.deleteUserGallery': with_session(lambda user, gid: (delete_gallery(user, gid), ok('deleteUserGallery'))[1]),
        'xmlrpc.addToUserGallery': with_session(lambda user, cid, gid: (change_gallery(user, 'add', cid, gid), ok('addtousergallery'))[1]),
        'xmlrpc.removeFromUserGallery': with_session(lambda user, cid, gid: (change_gallery(user, 'remove', cid, gid), ok('removefromusergallery'))[1]),
        'xmlrpc.moveUpMediaInUserGallery': with_session(lambda user, cid, gid: (change_gallery(user, 'up', cid, gid), ok('moveup'))[1]),
        'xmlrpc.moveDownMediaInUserGallery': with_session(lambda user, cid, gid: (change_gallery(user, 'down', cid, gid), ok('movedown'))[1]),
        'xmlrpc.moveMediaToTopInUserGallery': with_session(lambda user, cid, gid: (change_gallery(user, 'top', cid, gid), ok('movetotop'))[1]),
        'xmlrpc.getUserAdvancedStats': with_session(advanced_stats),
    }


class Dispatcher(SimpleXMLRPCDispatcher):
    def _dispatch(self, method, params):
        try:
            return super()._dispatch(method, params)
        except ApiError as e:
            raise xmlrpc.client.Fault(int(e.code), MESSAGES.get(e.code, 'Internal error'))
        except TypeError:
            raise xmlrpc.client.Fault(2, 'Failed to parse request')


# ----------------------------------------------------------------------------------------------
# REST: the API key as the HTTP Basic user name, session_token in the query or form body.

def rest_call(path, q, base):
    group_method = path[len('/Rest/1/'):]
    lang = q.get('language_id')
    gsize = lambda: size(q.get('thumbnail_size') or 400, (110, 160, 400))
    if group_method == 'main/test':
        return {'test': 'SUCCESS'}
    if group_method == 'main/getData':
        return get_data()
    if group_method in ('search/getCategories1', 'search/getCategories2'):
        return categories('categories' + group_method[-1], lang, q.get('id'))
    if group_method == 'search/getTags':
        return tags(lang, q.get('type'))
    if group_method == 'search/getGalleries':
        lang, px = language(lang), gsize()
        return [gallery(g, lang, px, base) for g in DATA['galleries']]
    if group_method == 'search/getSeasonalGalleries':
        lang, px = language(lang), gsize()
        themes = [t for t in DATA['themes'] if q.get('theme_id') in (None, str(t['id']))]
        if not themes:
            raise ApiError('2401')
        return [dict({'theme_id': t['id'], 'name': t['name'][str(lang)],
                      'galleries': [gallery(GALLERIES[g], lang, px, base) for g in t['galleries']]},
                     **{k: v for k, v in gallery(GALLERIES[t['galleries'][0]], lang, px, base).items()
                        if k.startswith('thumbnail')}) for t in themes]
    if group_method == 'search/getCountries':
        return countries(lang)
    if group_method == 'search/getSearchResults':
        prefix, fprefix = 'search_parameters[', 'search_parameters[filters]['
        params = {k[len(prefix):-1]: v for k, v in q.items() if k.startswith(prefix) and not k.startswith(fprefix)}
        flt = {k[len(fprefix):-1]: v for k, v in q.items() if k.startswith(fprefix)}
        return search(params, flt, base, True)
    if group_method == 'media/getMediaData':
        return media_data(media(q.get('id')), language(lang), size(q.get('thumbnail_size')), base, True)
    if group_method == 'media/getBulkMediaData':
        lang, px = language(lang), size(q.get('thumbnail_size'))
        found = [media(i) for i in q.get('ids[]', [])]
        if not found:
            raise ApiError('100')
        return {str(m['id']): media_data(m, lang, px, base, True) for m in found}
    if group_method == 'media/getMediaGalleries':
        return media_galleries(q.get('id'), lang, q.get('thumbnail_size'), base)
    if group_method == 'media/getMediaComp':
        return dict(media_comp(q.get('id'), base), htmltag='<img src="%s" />' % media_comp(q.get('id'), base)['url'])
    if group_method == 'media/getHomePageImages':
        language(lang)
        return [{'id': i, 'url': '%s/media/%d' % (base, mid), 'src': '%s/comps/%d.png' % (base, mid)}
                for i, mid in DATA['home_images']]
    if group_method == 'user/loginUser':
        return {'session_token': login(q.get('login'), q.get('pass'))}
    user = session(q.get('session_token'))
    gid = q.get('id')
    if group_method == 'user/getUserData':
        return user_data(user)
    if group_method == 'user/getUserStats':
        return user_stats(user)
    if group_method == 'user/getUserGalleries':
        return [gallery(g, 0, 110, base) for g in user['galleries']]
    if group_method == 'user/getUserGalleryMedias':
        return user_gallery_medias(user, q.get('page'), q.get('nb_per_page'), q.get('thumbnail_size'), gid, base, True)
    if group_method == 'user/createUserGallery':
        return {'id': create_gallery(user, q.get('name'))}
    if group_method == 'user/deleteUserGallery':
        delete_gallery(user, gid)
        return {'deleteUserGallery': 'success'}
    actions = {'user/addToUserGallery': ('add', 'addtousergallery'),
               'user/removeFromUserGallery': ('remove', 'removefromusergallery'),
               'user/moveUpMediaInUserGallery': ('up', 'moveup'),
               'user/moveDownMediaInUserGallery': ('down', 'movedown'),
               'user/moveMediaToTopInUserGallery': ('top', 'movetotop')}
    if group_method in actions:
        change_gallery(user, actions[group_method][0], q.get('content_id'), gid)
        return {actions[group_method][1]: 'success'}
    if group_method == 'user/getUserAdvancedStats':
        return advanced_stats(user, q.get('type'), q.get('time_range'), q.get('easy_date_period'),
                              q.get('start_date'), q.get('end_date'))
    raise ApiError('31')


class Handler(BaseHTTPRequestHandler):
    protocol_version = 'HTTP/1.1'

    def log_message(self, *args):
        pass

    def base(self):
        return 'http://%s:%d' % self.server.server_address[:2]

    def send(self, status, body, content_type):
        self.send_response(status)
        self.send_header('Content-Type', content_type)
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        self.handle_request(b'')

    def do_POST(self):
        self.handle_request(self.rfile.read(int(self.headers.get('Content-Length') or 0)))

    def handle_request(self, body):
        url = urlsplit(self.path)
        if url.path == '/Xmlrpc/rpc' and self.command == 'POST':
            reply = self.server.dispatcher._marshaled_dispatch(body)
            return self.send(200, reply, 'text/xml')
        if url.path.startswith('/comps/') or url.path.startswith('/thumbs/'):
            mid = url.path.rsplit('/', 1)[1].split('.')[0].split('_')[0]
            if mid.isdigit() and int(mid) in MEDIA:
                return self.send(200, COMP, 'image/png')
            return self.send(200, b'Bad media id', 'text/plain')
        if not url.path.startswith('/Rest/1/'):
            return self.send(404, b'{"code":"31"}', 'application/json')
        pairs = parse_qsl(url.query, keep_blank_values=True) + parse_qsl(body.decode('utf-8'), keep_blank_values=True)
        q = {}
        for k, v in pairs:
            if k.endswith('[]'):
                q.setdefault(k, []).append(v)
            else:
                q[k] = v
        try:
            auth = self.headers.get('Authorization') or ''
            key = base64.b64decode(auth[6:]).decode('utf-8').split(':')[0] if auth.startswith('Basic ') else None
            check_key(key)
            reply, status = rest_call(url.path, q, self.base()), 200
        except ApiError as e:
            reply, status = {'code': e.code}, 401 if e.code in ('10', '11', '020', '021', '4002') else 400
        body = json.dumps(reply, ensure_ascii=False, separators=(',', ':')).encode('utf-8')
        self.send(status, body, 'application/json')


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument('--port', type=int, default=8765)
    port = parser.parse_args().port
    server = ThreadingHTTPServer(('127.0.0.1', port), Handler)
    server.dispatcher = Dispatcher(allow_none=False, encoding='utf-8')
    for name, fn in xmlrpc_methods('http://127.0.0.1:%d' % server.server_address[1]).items():
        server.dispatcher.register_function(fn, name)
    print('Telrolin stand-in listening on http://127.0.0.1:%d' % server.server_address[1], flush=True)
    server.serve_forever()


if __name__ == '__main__':
    main()
